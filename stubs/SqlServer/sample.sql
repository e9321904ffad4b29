-- Sample database for the SQL Server stand-in (loaded as Sample=stubs/SqlServer/sample.sql).
-- Customers <- Orders -> Employees (which references itself) and Orders <- [Order Lines].

CREATE TABLE [dbo].[Customers] (
    [CustomerId] int IDENTITY(1,1) NOT NULL,
    [Code] char(5) NOT NULL,
    [Name] nvarchar(100) NOT NULL,
    [Email] varchar(100) NULL,
    [Balance] decimal(10,2) NULL,
    [Active] bit NOT NULL,
    [Created] datetime NOT NULL,
    CONSTRAINT [PK_Customers] PRIMARY KEY CLUSTERED ([CustomerId] ASC)
)
GO

CREATE TABLE [dbo].[Employees] (
    [EmployeeId] int NOT NULL PRIMARY KEY,
    [Name] nvarchar(50) NOT NULL,
    [ManagerId] int NULL REFERENCES [dbo].[Employees] ([EmployeeId]),
    [Badge] uniqueidentifier NULL,
    [Photo] varbinary(max) NULL
)
GO

CREATE TABLE [dbo].[Orders] (
    [OrderId] bigint NOT NULL,
    [CustomerId] int NOT NULL,
    [EmployeeId] int NULL,
    [OrderDate] date NOT NULL,
    [ShipTime] time(7) NULL,
    [PlacedAt] datetimeoffset(7) NULL,
    [Region] nchar(2) NULL,
    CONSTRAINT [PK_Orders] PRIMARY KEY ([OrderId]),
    CONSTRAINT [FK_Orders_Customers] FOREIGN KEY ([CustomerId]) REFERENCES [dbo].[Customers] ([CustomerId]),
    CONSTRAINT [FK_Orders_Employees] FOREIGN KEY ([EmployeeId]) REFERENCES [dbo].[Employees] ([EmployeeId])
)
GO

CREATE TABLE [dbo].[Order Lines] (
    [OrderId] bigint NOT NULL,
    [Line] int NOT NULL,
    [Product] varchar(50) NOT NULL,
    [Quantity] int NOT NULL,
    [Price] decimal(10,2) NOT NULL,
    [Weight] float NULL,
    CONSTRAINT [PK_Order_Lines] PRIMARY KEY ([OrderId], [Line]),
    CONSTRAINT [FK_Order_Lines_Orders] FOREIGN KEY ([OrderId]) REFERENCES [dbo].[Orders] ([OrderId])
)
GO

CREATE VIEW [dbo].[CustomerOrders] AS
SELECT c.[Name], o.[OrderId], o.[OrderDate]
FROM [dbo].[Customers] c INNER JOIN [dbo].[Orders] o ON o.[CustomerId] = c.[CustomerId]
GO

INSERT INTO [dbo].[Customers] ([Code], [Name], [Email], [Balance], [Active], [Created]) VALUES ('ALF', N'Alfreds Futterkiste', 'alfreds@example.com', 1250.50, 1, '2020-01-15T09:30:00')
INSERT INTO [dbo].[Customers] ([Code], [Name], [Email], [Balance], [Active], [Created]) VALUES ('OBR', N'O''Brien & Sons', NULL, -20.00, 0, '2021-06-01 14:05:30.250')
INSERT INTO [dbo].[Customers] ([Code], [Name], [Email], [Balance], [Active], [Created]) VALUES ('ZOE', N'Zoë Café', 'zoe@example.com', NULL, 1, '2022-12-31 23:59:59')
GO

INSERT INTO [dbo].[Employees] ([EmployeeId], [Name], [ManagerId], [Badge], [Photo]) VALUES (1, N'Ana Silva', NULL, '6F9619FF-8B86-D011-B42D-00C04FC964FF', 0x89504E47)
INSERT INTO [dbo].[Employees] ([EmployeeId], [Name], [ManagerId], [Badge], [Photo]) VALUES (2, N'Bruno Costa', 1, NULL, NULL)
INSERT INTO [dbo].[Employees] ([EmployeeId], [Name], [ManagerId], [Badge], [Photo]) VALUES (3, N'Carla Dias', 1, '0E984725-C51C-4BF4-9960-E1C80E27ABA0', 0x)
GO

INSERT INTO [dbo].[Orders] ([OrderId], [CustomerId], [EmployeeId], [OrderDate], [ShipTime], [PlacedAt], [Region]) VALUES (10248, 1, 2, '2023-03-01', '14:30:00', '2023-03-01 14:30:00 +01:00', N'EU')
INSERT INTO [dbo].[Orders] ([OrderId], [CustomerId], [EmployeeId], [OrderDate], [ShipTime], [PlacedAt], [Region]) VALUES (10249, 2, NULL, '2023-03-02', NULL, NULL, NULL)
INSERT INTO [dbo].[Orders] ([OrderId], [CustomerId], [EmployeeId], [OrderDate], [ShipTime], [PlacedAt], [Region]) VALUES (5000000000, 1, 3, '2023-04-10', '08:15:30.1234567', '2023-04-10 08:15:30.1234567 -05:00', N'US')
GO

INSERT INTO [dbo].[Order Lines] ([OrderId], [Line], [Product], [Quantity], [Price], [Weight]) VALUES (10248, 1, 'Chai', 10, 18.00, 0.5)
INSERT INTO [dbo].[Order Lines] ([OrderId], [Line], [Product], [Quantity], [Price], [Weight]) VALUES (10248, 2, 'Chef Anton''s Gumbo', 2, 21.35, NULL)
INSERT INTO [dbo].[Order Lines] ([OrderId], [Line], [Product], [Quantity], [Price], [Weight]) VALUES (10249, 1, 'Tofu', 5, 23.25, 1.25)
INSERT INTO [dbo].[Order Lines] ([OrderId], [Line], [Product], [Quantity], [Price], [Weight]) VALUES (5000000000, 1, 'Chai', 1, 18.00, 0.5)
GO
