Namespace SQLDumper.Dumper.Database
    ''' <summary>
    ''' Builds T-SQL text over SQL Server system tables and views. Nothing here runs a query,
    ''' whatever provider later executes the text.
    ''' </summary>
    Public Class DBQuerys
        ''' <summary>
        ''' Gives a single row with one column, name, holding the database the connection is
        ''' currently using, so a reader can fetch it with Item("name") or Item(0).
        ''' </summary>
        Public Shared Function DBName() As String
            ' DB_name() with no argument follows the session's current database, so after a USE
            ' statement on the same connection it reports the new database rather than the one
            ' first connected to.
            Return "SELECT DB_name() AS name"
        End Function

        ''' <summary>
        ''' Returns one column, name, and one row per database, with no ORDER BY, so row order is
        ''' whatever the server gives. The query takes no version argument. sysdatabases is a
        ''' compatibility view that SQL Server provides both on versions with the sys.* catalog
        ''' views and on versions without them, unlike the object queries below that switch on
        ''' ServerVersion.
        ''' </summary>
        Public Shared Function GetAllDatabases() As String
            ' sysdatabases lists every database on the server, not only the current one.
            Return "select name From sysdatabases"
        End Function

        ''' <summary>
        ''' id is concatenated into the text. Being a Long, it can only add digits and a sign.
        ''' </summary>
        Public Shared Function Columns(ByVal id As Long) As String
            ' Gives one row per column in colorder. The primary-key filter sits in the join rather
            ' than in WHERE, so other constraints show as NULL instead of removing the column. A
            ' column in several constraints repeats, and the DESC sort puts its PRIMARY KEY row
            ' before the NULL rows. isIdentity is always 0 here.
            Return _
                "SELECT st.name as 'name_type', sc.name, colorder, id, tc.CONSTRAINT_TYPE, 'isIdentity' = 0 FROM syscolumns sc INNER JOIN " & _
                "systypes st ON sc.xtype = st.xtype AND sc.xusertype = st.xusertype " & _
                "LEFT OUTER JOIN INFORMATION_SCHEMA.CONSTRAINT_COLUMN_USAGE ccu ON sc.name = ccu.COLUMN_NAME AND OBJECT_NAME(sc.id) = ccu.TABLE_NAME LEFT OUTER JOIN " & _
                "INFORMATION_SCHEMA.TABLE_CONSTRAINTS tc ON tc.CONSTRAINT_NAME = ccu.CONSTRAINT_NAME " & _
                "AND tc.TABLE_NAME = ccu.TABLE_NAME " & _
                "AND ( tc.CONSTRAINT_TYPE IS NULL OR tc.CONSTRAINT_TYPE = 'PRIMARY KEY') " & _
                "WHERE sc.id = " & id & " ORDER BY sc.colorder,  tc.CONSTRAINT_TYPE DESC"
        End Function

        ''' <summary>
        ''' Gives one row per view column, and a column in several constraints repeats. order_id is
        ''' a constant 0, matching the leading column of the GetOrderedTables result.
        ''' </summary>
        Public Shared Function GetViews(ByVal ServerVersion As Integer) As String
            ' ret holds one of two texts that return the same nine columns in the same order and
            ' under the same names: order_id, id, name, owner, name_type, name_column, colorder,
            ' CONSTRAINT_TYPE, isIdentity. Code that reads the rows by name or by position
            ' therefore needs no version check. With DBConnection.ServerVersion as the argument, a
            ' version string starting "09" gives 9 and the sys.* text. A string starting "08"
            ' gives 8 and one starting "10" gives 10, and both of those take the sysobjects text.
            Dim ret As String

            ' Only exactly 9 uses sys.objects and sys.schemas. Every other value, higher ones
            ' included, uses sysobjects and sysusers.
            If ServerVersion = 9 Then
                ' Unlike Columns, the TABLE_CONSTRAINTS join has no PRIMARY KEY filter, so
                ' CONSTRAINT_TYPE can hold any type that view lists, such as FOREIGN KEY or
                ' UNIQUE, as well as NULL. isIdentity is 1 only when syscolumns.status equals 128
                ' exactly: a status of 128 gives 1, and a status of 0, or any other value, gives
                ' 0. The view names syssegments and sysconstraints are named out, because they are
                ' system-supplied views that the catalogue lists with type V beside user views.
                ret = "select 0 as order_id, o.object_id as 'id', o.name, u.name as 'owner',st.name as 'name_type', sc.name as 'name_column', colorder, tc.CONSTRAINT_TYPE, " & _
                    "'isIdentity' = CASE WHEN sc.status = 128 THEN 1 ELSE 0 END " & _
                    " from sys.objects o INNER JOIN sys.schemas u on o.schema_id = u.schema_id " & _
                    "INNER JOIN syscolumns sc ON o.object_id = sc.id " & _
                    "INNER JOIN systypes st ON sc.xtype = st.xtype AND sc.xusertype = st.xusertype " & _
                    "LEFT OUTER JOIN " & _
                    "INFORMATION_SCHEMA.CONSTRAINT_COLUMN_USAGE ccu ON sc.name = ccu.COLUMN_NAME AND OBJECT_NAME(sc.id) = ccu.TABLE_NAME " & _
                    "LEFT OUTER JOIN INFORMATION_SCHEMA.TABLE_CONSTRAINTS tc " & _
                    "ON tc.CONSTRAINT_NAME = ccu.CONSTRAINT_NAME AND tc.TABLE_NAME = ccu.TABLE_NAME " & _
                    "where o.type = 'V'  and o.name not in ('syssegments', 'sysconstraints') " & _
                    "ORDER BY order_id ASC, o.name ASC,sc.colorder"
            Else
                ' owner here is the owning user, while on the 9 branch it is the schema. Both are
                ' exposed under the same column name.
                ret = "select 0 as order_id, o.id, o.name, u.name as 'owner',st.name as 'name_type', sc.name as 'name_column', colorder, tc.CONSTRAINT_TYPE, " & _
                    "'isIdentity' = CASE WHEN sc.status = 128 THEN 1 ELSE 0 END " & _
                    " from sysobjects o INNER JOIN sysusers u on o.uid = u.uid " & _
                    "INNER JOIN syscolumns sc ON o.id = sc.id " & _
                    "INNER JOIN systypes st ON sc.xtype = st.xtype AND sc.xusertype = st.xusertype " & _
                    "LEFT OUTER JOIN " & _
                    "INFORMATION_SCHEMA.CONSTRAINT_COLUMN_USAGE ccu ON sc.name = ccu.COLUMN_NAME AND OBJECT_NAME(sc.id) = ccu.TABLE_NAME " & _
                    "LEFT OUTER JOIN INFORMATION_SCHEMA.TABLE_CONSTRAINTS tc " & _
                    "ON tc.CONSTRAINT_NAME = ccu.CONSTRAINT_NAME AND tc.TABLE_NAME = ccu.TABLE_NAME " & _
                    "where o.xtype = 'V'  and o.name not in ('syssegments', 'sysconstraints') " & _
                    "ORDER BY order_id ASC, o.name ASC,sc.colorder"
            End If

            ' order_id is a constant, so the sort runs by view name and then colorder. For
            ' example, view A with two columns and view B with one come out as A column 1, A
            ' column 2, B column 1. The text is only built here, and it can be passed to
            ' DBConnection.CreateCommand as its CommandText to run it.
            Return ret
        End Function

        ''' <summary>
        ''' Has the same row shape as GetViews, for user tables, with dtproperties and sysdiagrams
        ''' left out. Rows sort by owner before name, so same-named tables under different owners
        ''' stay in separate runs.
        ''' </summary>
        Public Shared Function GetAllTables(ByVal ServerVersion As Integer) As String
            ' Filled by one of two texts that mirror GetViews column for column. They differ from
            ' it only in selecting objects of type U, in the two table names left out, and in the
            ' extra u.name sort key placed before o.name.
            Dim ret As String

            ' Uses the same version rule as GetViews: only exactly 9 takes the sys.* branch.
            If ServerVersion = 9 Then
                ' On version 9, sys.objects.type U marks user tables, and owner is the schema name
                ' taken from sys.schemas. dtproperties and sysdiagrams are tables that SQL Server
                ' tools use to hold database diagrams, so they are dropped even though they are
                ' typed as user tables. Example of the sort: tables dbo.Orders, sales.Items and
                ' dbo.Customers come out as dbo.Customers, dbo.Orders, sales.Items, each with its
                ' columns in colorder.
                ret = "select 0 as order_id, o.object_id as 'id', o.name, u.name as 'owner',st.name as 'name_type', sc.name as 'name_column', colorder, tc.CONSTRAINT_TYPE, " & _
                    "'isIdentity' = CASE WHEN sc.status = 128 THEN 1 ELSE 0 END " & _
                    " from sys.objects o INNER JOIN sys.schemas u on o.schema_id = u.schema_id " & _
                    "INNER JOIN syscolumns sc ON o.object_id = sc.id " & _
                    "INNER JOIN systypes st ON sc.xtype = st.xtype AND sc.xusertype = st.xusertype " & _
                    "LEFT OUTER JOIN " & _
                    "INFORMATION_SCHEMA.CONSTRAINT_COLUMN_USAGE ccu ON sc.name = ccu.COLUMN_NAME AND OBJECT_NAME(sc.id) = ccu.TABLE_NAME " & _
                    "LEFT OUTER JOIN INFORMATION_SCHEMA.TABLE_CONSTRAINTS tc " & _
                    "ON tc.CONSTRAINT_NAME = ccu.CONSTRAINT_NAME AND tc.TABLE_NAME = ccu.TABLE_NAME " & _
                    "where o.type = 'U' and o.name not in ('dtproperties', 'sysdiagrams') " & _
                    "ORDER BY order_id ASC, u.name, o.name ASC,sc.colorder"
            Else
                ' For any version other than 9, sysobjects.xtype U selects user tables, and the
                ' join to sysusers through uid gives the owning user's name as owner. The joins,
                ' columns and sort are otherwise the same as in the version 9 text, so a version 8
                ' server and a version 10 server both receive this text.
                ret = "select 0 as order_id, o.id, o.name, u.name as 'owner',st.name as 'name_type', sc.name as 'name_column', colorder, tc.CONSTRAINT_TYPE, " & _
                    "'isIdentity' = CASE WHEN sc.status = 128 THEN 1 ELSE 0 END " & _
                    " from sysobjects o INNER JOIN sysusers u on o.uid = u.uid " & _
                    "INNER JOIN syscolumns sc ON o.id = sc.id " & _
                    "INNER JOIN systypes st ON sc.xtype = st.xtype AND sc.xusertype = st.xusertype " & _
                    "LEFT OUTER JOIN " & _
                    "INFORMATION_SCHEMA.CONSTRAINT_COLUMN_USAGE ccu ON sc.name = ccu.COLUMN_NAME AND OBJECT_NAME(sc.id) = ccu.TABLE_NAME " & _
                    "LEFT OUTER JOIN INFORMATION_SCHEMA.TABLE_CONSTRAINTS tc " & _
                    "ON tc.CONSTRAINT_NAME = ccu.CONSTRAINT_NAME AND tc.TABLE_NAME = ccu.TABLE_NAME " & _
                    "where o.xtype = 'U' and o.name not in ('dtproperties', 'sysdiagrams') " & _
                    "ORDER BY order_id ASC, u.name, o.name ASC,sc.colorder"
            End If

            ' The sort keys are owner, name and colorder, so all rows of one table are contiguous
            ' and a reader can start a new table whenever id changes. Within a table, a column
            ' repeats once for each matching constraint, and those repeats sit next to each other
            ' because they share one colorder.
            Return ret
        End Function

        ''' <summary>
        ''' Returns a T-SQL batch that ranks the selected tables so referenced tables come before
        ''' the tables that reference them, then lists their columns in rank order. XmlIds must hold
        ''' /items/item elements whose id attribute is a table's object id.
        ''' </summary>
        Public Shared Function GetOrderedTables(ByVal XmlIds As String) As String
            ' Single quotes in XmlIds are doubled so the XML stays one string literal inside the
            ' batch.
            Return _
             "declare @xml_hndl int " & vbCrLf & _
                    "exec sp_xml_preparedocument @xml_hndl OUTPUT, '" & Replace(XmlIds, "'", "''") & "'" & vbCrLf & _
                    "declare @tbl_selected TABLE(table_id int)" & vbCrLf & _
                    "Insert Into @tbl_selected " & vbCrLf & _
                    "Select " & vbCrLf & _
                    "            IDToInsert" & vbCrLf & _
                    "            From" & vbCrLf & _
                    "            OPENXML(@xml_hndl, '/items/item', 1)" & vbCrLf & _
                    "            With" & vbCrLf & _
                    "                     (" & vbCrLf & _
                    "          IDToInsert int '@id'" & vbCrLf & _
                    "                       )" & vbCrLf & _
                    "exec sp_xml_removedocument @xml_hndl" & vbCrLf & _
                    "DECLARE @order_id AS INT" & vbCrLf & _
                    "DECLARE @object_id AS INT" & vbCrLf & _
                    "DECLARE @id as INT" & vbCrLf & _
                    "DECLARE @i AS INT" & vbCrLf & _
                    "DECLARE @order_id2 AS INT" & vbCrLf & _
                    "DECLARE @object_id2 AS INT" & vbCrLf & _
                    "DECLARE @tbl TABLE(order_id int, id int , name varchar(255))" & vbCrLf & _
                            vbCrLf & _
                    "SET NOCOUNT ON" & vbCrLf & _
                            vbCrLf & _
                    "/* insere os dados numa variável do tipo tabela  */" & vbCrLf & _
                    "INSERT INTO @tbl " & vbCrLf & _
                            vbCrLf & _
                    "select DISTINCT 0 as order_id, rkeyid as id, object_name(rkeyid) as name from (SELECT * FROM sysforeignkeys WHERE fkeyid <> rkeyid) as tbl where rkeyid not in (select fkeyid from sysforeignkeys  WHERE fkeyid <> rkeyid)  " & vbCrLf & _
                     "Union " & vbCrLf & _
                     "select DISTINCT 50000 as order_id, rkeyid as id,object_name(rkeyid) as name from (SELECT * FROM sysforeignkeys WHERE fkeyid <> rkeyid) as tbl  where rkeyid in (select fkeyid from sysforeignkeys   WHERE fkeyid <> rkeyid) and fkeyid in (select fkeyid from sysforeignkeys   WHERE fkeyid <> rkeyid) " & vbCrLf & _
                    "Union " & vbCrLf & _
                    "select DISTINCT 70000 as order_id, rkeyid as id,object_name(rkeyid) as name from (SELECT * FROM sysforeignkeys WHERE fkeyid <> rkeyid) as tbl  where rkeyid in (select fkeyid from sysforeignkeys   WHERE fkeyid <> rkeyid) and fkeyid not in (select fkeyid from sysforeignkeys   WHERE fkeyid <> rkeyid) " & vbCrLf & _
                    "Union " & vbCrLf & _
                    "select DISTINCT 100000 as order_id, fkeyid as id,object_name(fkeyid) as name from (SELECT * FROM sysforeignkeys WHERE fkeyid <> rkeyid) as tbl  where fkeyid not in (select rkeyid from sysforeignkeys   WHERE fkeyid <> rkeyid) order by order_id ASC" & vbCrLf & _
                    " " & vbCrLf & _
                            vbCrLf & _
                    "DELETE FROM @tbl WHERE id NOT IN (SELECT table_id FROM @tbl_selected)" & vbCrLf & _
                    "IF NOT EXISTS( SELECT TOP 1 1 FROM @tbl) " & vbCrLf & _
                    "   RETURN " & vbCrLf & _
                    "/* 40000 -> têm pkeys em 50000 para fkeys em 50000 */" & vbCrLf & _
                    "UPDATE @tbl" & vbCrLf & _
                    "SET order_id = 40000" & vbCrLf & _
                    "WHERE id in (" & vbCrLf & _
                    "SELECT  rkeyid" & vbCrLf & _
                    "FROM sysforeignkeys " & vbCrLf & _
                    "WHERE rkeyid in (select id from @tbl WHERE order_id = 50000) " & vbCrLf & _
                    "and fkeyid in (select id from @tbl WHERE order_id = 50000) " & vbCrLf & _
                    ")" & vbCrLf & _
                            vbCrLf & _
                    "/* 99999 -> têm pkeys em 50000 para fkeys em 100000*/" & vbCrLf & _
                    "UPDATE @tbl" & vbCrLf & _
                    "SET order_id = 99999" & vbCrLf & _
                    "WHERE id in (" & vbCrLf & _
                    "SELECT  rkeyid" & vbCrLf & _
                    "FROM sysforeignkeys " & vbCrLf & _
                    "WHERE rkeyid in (select id from @tbl WHERE order_id = 50000) " & vbCrLf & _
                    "and fkeyid in (select id from @tbl WHERE order_id = 100000) " & vbCrLf & _
                    ")" & vbCrLf & _
                            vbCrLf & _
                    "/* 5000 -> têm fkeys em 0 para fkeys em 40000 */" & vbCrLf & _
                    "UPDATE @tbl" & vbCrLf & _
                    "SET order_id = 5000" & vbCrLf & _
                    "WHERE id in (" & vbCrLf & _
                    "SELECT  fkeyid" & vbCrLf & _
                    "FROM sysforeignkeys " & vbCrLf & _
                    "WHERE rkeyid in (select id from @tbl WHERE order_id = 0) " & vbCrLf & _
                    "and fkeyid  in (select id from @tbl WHERE order_id = 40000) " & vbCrLf & _
                    "and fkeyid not in (select id from @tbl WHERE order_id > 40000) " & vbCrLf & _
                    ")" & vbCrLf & _
                    "/* 15000 -> têm fkeys em 5000 para fkeys em 40000 */" & vbCrLf & _
                    "UPDATE @tbl" & vbCrLf & _
                    "SET order_id = 15000" & vbCrLf & _
                    "WHERE id in (" & vbCrLf & _
                    "SELECT  rkeyid" & vbCrLf & _
                    "FROM sysforeignkeys " & vbCrLf & _
                    "WHERE rkeyid  in (select id from @tbl WHERE order_id = 40000)" & vbCrLf & _
                    "and rkeyid in (SELECT  fkeyid" & vbCrLf & _
                    "FROM sysforeignkeys " & vbCrLf & _
                    "WHERE rkeyid in (select id from @tbl WHERE order_id = 5000) " & vbCrLf & _
                    "and fkeyid  in (select id from @tbl WHERE order_id = 40000) )" & vbCrLf & _
                    "and fkeyid  in (select id from @tbl WHERE order_id = 40000) " & vbCrLf & _
                    ")" & vbCrLf & _
                            vbCrLf & _
                            vbCrLf & _
                    "/* alterado todos os order_id = 5000 para terem ids únicos */" & vbCrLf & _
                    "DECLARE CUR CURSOR LOCAL FOR" & vbCrLf & _
                    "   SELECT id FROM @tbl WHERE order_id = 5000" & vbCrLf & _
                    "OPEN CUR" & vbCrLf & _
                    "FETCH NEXT FROM CUR INTO @object_id " & vbCrLf & _
                    "SET @i = 0" & vbCrLf & _
                    "WHILE @@FETCH_STATUS = 0 BEGIN" & vbCrLf & _
                    "   SET @i = @i + 1" & vbCrLf & _
                    "   UPDATE @tbl SET order_id = order_id - @i WHERE id = @object_id  " & vbCrLf & _
                    "   FETCH NEXT FROM CUR INTO @object_id" & vbCrLf & _
                    "END" & vbCrLf & _
                    "CLOSE CUR" & vbCrLf & _
                    "DEALLOCATE CUR" & vbCrLf & _
                            vbCrLf & _
                    "/* alterado todos os order_id = 0 para terem ids únicos */" & vbCrLf & _
                    "DECLARE CUR CURSOR LOCAL FOR" & vbCrLf & _
                    "   SELECT id FROM @tbl WHERE order_id = 0" & vbCrLf & _
                    "OPEN CUR" & vbCrLf & _
                    "FETCH NEXT FROM CUR INTO @object_id" & vbCrLf & _
                    "SET @i = 0" & vbCrLf & _
                    "WHILE @@FETCH_STATUS = 0 BEGIN" & vbCrLf & _
                    "   SET @i = @i + 1" & vbCrLf & _
                    "   UPDATE @tbl SET order_id = order_id + @i WHERE id = @object_id  " & vbCrLf & _
                    "   FETCH NEXT FROM CUR INTO @object_id" & vbCrLf & _
                    "END" & vbCrLf & _
                    "CLOSE CUR" & vbCrLf & _
                    "DEALLOCATE CUR" & vbCrLf & _
                            vbCrLf & _
                    "/* alterado todos os order_id = 5000 para terem ids únicos */" & vbCrLf & _
                    "DECLARE CUR CURSOR LOCAL FOR" & vbCrLf & _
                    "   SELECT id FROM @tbl WHERE order_id = 5000" & vbCrLf & _
                    "OPEN CUR" & vbCrLf & _
                    "FETCH NEXT FROM CUR INTO @object_id" & vbCrLf & _
                    "SET @i = 0" & vbCrLf & _
                    "WHILE @@FETCH_STATUS = 0 BEGIN" & vbCrLf & _
                    "   SET @i = @i + 1" & vbCrLf & _
                    "   UPDATE @tbl SET order_id = order_id - @i WHERE id = @object_id  " & vbCrLf & _
                    "   FETCH NEXT FROM CUR INTO @object_id" & vbCrLf & _
                    "END" & vbCrLf & _
                    "CLOSE CUR" & vbCrLf & _
                    "DEALLOCATE CUR" & vbCrLf & _
                            vbCrLf & _
                    "/* alterado todos os order_id = 15000 para terem ids únicos */" & vbCrLf & _
                    "DECLARE CUR CURSOR LOCAL FOR" & vbCrLf & _
                    "   SELECT id FROM @tbl WHERE order_id = 15000" & vbCrLf & _
                    "OPEN CUR" & vbCrLf & _
                    "FETCH NEXT FROM CUR INTO @object_id" & vbCrLf & _
                    "SET @i = 0" & vbCrLf & _
                    "WHILE @@FETCH_STATUS = 0 BEGIN" & vbCrLf & _
                    "   SET @i = @i + 1" & vbCrLf & _
                    "   UPDATE @tbl SET order_id = order_id - @i WHERE id = @object_id  " & vbCrLf & _
                    "   FETCH NEXT FROM CUR INTO @object_id" & vbCrLf & _
                    "END" & vbCrLf & _
                    "CLOSE CUR" & vbCrLf & _
                    "DEALLOCATE CUR" & vbCrLf & _
                            vbCrLf & _
                    "/* alterado todos os order_id = 40000 para terem ids únicos */" & vbCrLf & _
                    "DECLARE CUR CURSOR LOCAL FOR" & vbCrLf & _
                    "   SELECT id FROM @tbl WHERE order_id = 40000" & vbCrLf & _
                    "OPEN CUR" & vbCrLf & _
                    "FETCH NEXT FROM CUR INTO @object_id" & vbCrLf & _
                    "SET @i = 0" & vbCrLf & _
                    "WHILE @@FETCH_STATUS = 0 BEGIN" & vbCrLf & _
                    "   SET @i = @i + 1" & vbCrLf & _
                    "   UPDATE @tbl SET order_id = order_id - @i WHERE id = @object_id  " & vbCrLf & _
                    "   FETCH NEXT FROM CUR INTO @object_id" & vbCrLf & _
                    "END" & vbCrLf & _
                    "CLOSE CUR" & vbCrLf & _
                    "DEALLOCATE CUR" & vbCrLf & _
                            vbCrLf & _
                    "/* alterado todos os order_id = 50000 para terem ids únicos */" & vbCrLf & _
                    "DECLARE CUR CURSOR LOCAL FOR" & vbCrLf & _
                    "   SELECT id FROM @tbl WHERE order_id = 50000" & vbCrLf & _
                    "OPEN CUR" & vbCrLf & _
                    "FETCH NEXT FROM CUR INTO @object_id" & vbCrLf & _
                    "SET @i = 0" & vbCrLf & _
                    "WHILE @@FETCH_STATUS = 0 BEGIN" & vbCrLf & _
                    "   SET @i = @i + 1" & vbCrLf & _
                    "   UPDATE @tbl SET order_id = order_id - @i WHERE id = @object_id  " & vbCrLf & _
                    "   FETCH NEXT FROM CUR INTO @object_id" & vbCrLf & _
                    "END" & vbCrLf & _
                    "CLOSE CUR" & vbCrLf & _
                    "DEALLOCATE CUR" & vbCrLf & _
                            vbCrLf & _
                    "/* alterado todos os order_id = 100000 para terem ids únicos */" & vbCrLf & _
                    "DECLARE CUR CURSOR LOCAL FOR" & vbCrLf & _
                    "   SELECT id FROM @tbl WHERE order_id = 100000" & vbCrLf & _
                    "OPEN CUR" & vbCrLf & _
                    "FETCH NEXT FROM CUR INTO @object_id" & vbCrLf & _
                    "SET @i = 0" & vbCrLf & _
                    "WHILE @@FETCH_STATUS = 0 BEGIN" & vbCrLf & _
                    "   SET @i = @i + 1" & vbCrLf & _
                    "   UPDATE @tbl SET order_id = order_id - @i WHERE id = @object_id  " & vbCrLf & _
                    "   FETCH NEXT FROM CUR INTO @object_id" & vbCrLf & _
                    "END" & vbCrLf & _
                    "CLOSE CUR" & vbCrLf & _
                    "DEALLOCATE CUR" & vbCrLf & _
                            vbCrLf & _
                            vbCrLf & _
                    "/* reordena para os que têm tanto pk como fk estejam na ordem correcta (1->5000)*/" & vbCrLf & _
                    "DECLARE @end AS BIT" & vbCrLf & _
                    "SET @end = 0" & vbCrLf & _
                    "WHILE @end = 0 BEGIN" & vbCrLf & _
                    "   SET @end = 1" & vbCrLf & _
                    "DECLARE CUR CURSOR LOCAL FOR" & vbCrLf & _
                    "SELECT order_id, id FROM @tbl WHERE order_id BETWEEN 1 AND 5000" & vbCrLf & _
                    "OPEN CUR" & vbCrLf & _
                    "FETCH NEXT FROM CUR INTO @order_id, @object_id" & vbCrLf & _
                    "WHILE @@FETCH_STATUS = 0 BEGIN" & vbCrLf & _
                    "   DECLARE CUR2 CURSOR LOCAL FOR" & vbCrLf & _
                    "   SELECT  rkeyid FROM sysforeignkeys WHERE fkeyid = @object_id and rkeyid <> @object_id and rkeyid IN (select id from @tbl where order_id  BETWEEN 1 AND 5000)" & vbCrLf & _
                    "   OPEN CUR2" & vbCrLf & _
                    "   FETCH NEXT FROM CUR2 INTO  @object_id2" & vbCrLf & _
                    "   WHILE @@FETCH_STATUS = 0 BEGIN" & vbCrLf & _
                            vbCrLf & _
                    vbTab & "IF EXISTS(SELECT TOP 1 1 FROM sysforeignkeys WHERE fkeyid = @object_id2 and rkeyid = @object_id) BEGIN" & vbCrLf & _
                    vbTab & vbTab & "SET @order_id2 = (SELECT order_id FROM @tbl WHERE id = @object_id2)" & vbCrLf & _
                    vbTab & vbTab & "IF @order_id <> @order_id2 BEGIN" & vbCrLf & _
                    vbTab & vbTab & vbTab & "SET @end = 0" & vbCrLf & _
                    vbTab & vbTab & vbTab & "IF @order_id > @order_id2" & vbCrLf & _
                    vbTab & vbTab & vbTab & vbTab & "UPDATE @tbl SET order_id = @order_id WHERE id = @object_id2" & vbCrLf & _
                    vbTab & vbTab & vbTab & "ELSE" & vbCrLf & _
                    vbTab & vbTab & vbTab & vbTab & "UPDATE @tbl SET order_id = @order_id2 WHERE id = @object_id" & vbCrLf & _
                    vbTab & vbTab & "END" & vbCrLf & _
                    vbTab & "END " & vbCrLf & _
                            vbCrLf & _
                    vbTab & "IF EXISTS(SELECT TOP 1 1 FROM @tbl WHERE id = @object_id2 AND order_id > 0 and order_id < 5000 and order_id > @order_id) BEGIN" & vbCrLf & _
                    vbTab & vbTab & "SET @order_id2 = (SELECT order_id FROM @tbl WHERE id = @object_id2)" & vbCrLf & _
                    vbTab & vbTab & "SET @end = 0" & vbCrLf & _
                    vbTab & vbTab & "UPDATE @tbl SET order_id = @order_id2 WHERE id = @object_id" & vbCrLf & _
                    vbTab & vbTab & "UPDATE @tbl SET order_id = @order_id WHERE id = @object_id2" & vbCrLf & _
                    "   END" & vbCrLf & _
                    "   FETCH NEXT FROM CUR2 INTO  @object_id2" & vbCrLf & _
                    "END" & vbCrLf & _
                    "CLOSE CUR2" & vbCrLf & _
                    "DEALLOCATE CUR2" & vbCrLf & _
                    "FETCH NEXT FROM CUR INTO @order_id, @object_id" & vbCrLf & _
                    "END" & vbCrLf & _
                    "CLOSE CUR" & vbCrLf & _
                    "DEALLOCATE CUR" & vbCrLf & _
                    "END" & vbCrLf & _
                            vbCrLf & _
                            vbCrLf & _
                            vbCrLf & _
                    "/* reordena para os que têm tanto pk como fk estejam na ordem correcta (5001->15000)*/" & vbCrLf & _
                    "SET @end = 0" & vbCrLf & _
                    "WHILE @end = 0 BEGIN" & vbCrLf & _
                    "   SET @end = 1" & vbCrLf & _
                    "DECLARE CUR CURSOR LOCAL FOR" & vbCrLf & _
                    "SELECT order_id, id FROM @tbl WHERE order_id BETWEEN 5001 AND 15000" & vbCrLf & _
                    "OPEN CUR" & vbCrLf & _
                    "FETCH NEXT FROM CUR INTO @order_id, @object_id" & vbCrLf & _
                    "WHILE @@FETCH_STATUS = 0 BEGIN" & vbCrLf & _
                    "   DECLARE CUR2 CURSOR LOCAL FOR" & vbCrLf & _
                    "   SELECT  rkeyid FROM sysforeignkeys WHERE fkeyid = @object_id and rkeyid <> @object_id and rkeyid IN (select id from @tbl where order_id  BETWEEN 5001 AND 15000)" & vbCrLf & _
                    "   OPEN CUR2" & vbCrLf & _
                    "   FETCH NEXT FROM CUR2 INTO  @object_id2" & vbCrLf & _
                    "   WHILE @@FETCH_STATUS = 0 BEGIN" & vbCrLf & _
                            vbCrLf & _
                    vbTab & "IF EXISTS(SELECT TOP 1 1 FROM sysforeignkeys WHERE fkeyid = @object_id2 and rkeyid = @object_id) BEGIN" & vbCrLf & _
                    vbTab & vbTab & "SET @order_id2 = (SELECT order_id FROM @tbl WHERE id = @object_id2)" & vbCrLf & _
                    vbTab & vbTab & "IF @order_id <> @order_id2 BEGIN" & vbCrLf & _
                    vbTab & vbTab & vbTab & "SET @end = 0" & vbCrLf & _
                    vbTab & vbTab & vbTab & "IF @order_id > @order_id2" & vbCrLf & _
                    vbTab & vbTab & vbTab & vbTab & "UPDATE @tbl SET order_id = @order_id WHERE id = @object_id2" & vbCrLf & _
                    vbTab & vbTab & vbTab & "ELSE" & vbCrLf & _
                    vbTab & vbTab & vbTab & vbTab & "UPDATE @tbl SET order_id = @order_id2 WHERE id = @object_id" & vbCrLf & _
                    vbTab & vbTab & "END" & vbCrLf & _
                    vbTab & "END " & vbCrLf & _
                            vbCrLf & _
                    vbTab & "IF EXISTS(SELECT TOP 1 1 FROM @tbl WHERE id = @object_id2 AND order_id > 5001 and order_id < 15000 and order_id > @order_id) BEGIN" & vbCrLf & _
                    vbTab & vbTab & "SET @order_id2 = (SELECT order_id FROM @tbl WHERE id = @object_id2)" & vbCrLf & _
                    vbTab & vbTab & "SET @end = 0" & vbCrLf & _
                    vbTab & vbTab & "UPDATE @tbl SET order_id = @order_id2 WHERE id = @object_id" & vbCrLf & _
                    vbTab & vbTab & "UPDATE @tbl SET order_id = @order_id WHERE id = @object_id2" & vbCrLf & _
                    "   END" & vbCrLf & _
                    "   FETCH NEXT FROM CUR2 INTO  @object_id2" & vbCrLf & _
                    "END" & vbCrLf & _
                    "CLOSE CUR2" & vbCrLf & _
                    "DEALLOCATE CUR2" & vbCrLf & _
                    "FETCH NEXT FROM CUR INTO @order_id, @object_id" & vbCrLf & _
                    "END" & vbCrLf & _
                    "CLOSE CUR" & vbCrLf & _
                    "DEALLOCATE CUR" & vbCrLf & _
                    "END" & vbCrLf & _
                    "SET NOCOUNT OFF" & vbCrLf & _
                            vbCrLf & _
                    "SELECT t.*,st.name as 'name_type', sc.name as 'name_column', colorder, t.id, tc.CONSTRAINT_TYPE FROM @tbl t INNER JOIN syscolumns sc ON t.id = sc.id INNER JOIN systypes st ON sc.xtype = st.xtype AND sc.xusertype = st.xusertype LEFT OUTER JOIN INFORMATION_SCHEMA.CONSTRAINT_COLUMN_USAGE ccu ON sc.name = ccu.COLUMN_NAME AND OBJECT_NAME(sc.id) = ccu.TABLE_NAME LEFT OUTER JOIN INFORMATION_SCHEMA.TABLE_CONSTRAINTS tc ON tc.CONSTRAINT_NAME = ccu.CONSTRAINT_NAME AND tc.TABLE_NAME = ccu.TABLE_NAME ORDER BY order_id ASC, t.name ASC,sc.colorder" & vbCrLf & _
                            vbCrLf
        End Function

        ''' <summary>
        ''' Turns the checked tables into the XML id list for GetOrderedTables and returns the batch
        ''' text, not its result. Every item must be a Core.Structure.Table. Any error is shown in a
        ''' message box and "" is returned, so callers must treat an empty string as failure.
        ''' </summary>
        Public Shared Function SortTableSequence(ByVal checkedTables As ArrayList) As String
            ' Collects the selected table ids. Its text is what GetOrderedTables parses with
            ' OPENXML, which reads the id attribute of each /items/item element as an int.
            Dim XmlItemList As New Core.Structure.XmlItemList

            ' The cast of each item, the reading of its ID and the building of the batch text all
            ' sit inside this Try, so an exception from any of them is caught below instead of
            ' reaching the caller.
            Try
                ' The loop runs from 1 to Count and reads checkedTables(i - 1), so an empty list
                ' adds no items.
                For i As Integer = 1 To checkedTables.Count
                    ' CType throws InvalidCastException when an element is not a
                    ' Core.Structure.Table. A Nothing element casts to Nothing and fails one line
                    ' later instead, when tbl.ID is read.
                    Dim tbl As Core.Structure.Table = CType(checkedTables(i - 1), Core.Structure.Table)
                    ' Giving the same ID twice adds two items, which changes nothing, because the
                    ' batch uses the list only in a NOT IN test that drops unselected tables from
                    ' its ranking. If that test removes every ranked row, the batch hits RETURN
                    ' before its final SELECT, and the reader gets no result set at all.
                    XmlItemList.AddItem(tbl.ID.ToString)
                Next

                ' Called once, after the last AddItem and before ToString reads the list, and it
                ' is still called when the loop added nothing.
                XmlItemList.NoMoreItems()
                ' The batch it returns ranks only tables linked by a foreign key between two
                ' different tables. Referenced tables that reference nothing start at 0, tables
                ' that are both referenced and referencing start at 50000, and tables that
                ' reference others but are never referenced start at 100000. Later steps move some
                ' of them to 40000, 99999, 5000 or 15000. Cursors then make the ranks unique, so
                ' three tables at 0 become 1, 2 and 3, while three at 100000 become 99999, 99998
                ' and 99997. A selected table with no such key gets no row and is missing from the
                ' result.
                Return GetOrderedTables(XmlItemList.ToString)
            Catch ex As Exception
                ' The error is shown to the user rather than thrown, so the caller gets no
                ' exception and sees only the empty string returned below. The message box gives
                ' the exception's message but not which item in checkedTables caused it.
                MessageBox.Show(ex.Message)
            End Try

            ' Reached only after the Catch, because the Try returns on success. An empty
            ' checkedTables list still gets batch text back from GetOrderedTables, so "" here
            ' means an exception was raised, not that nothing was selected.
            Return ""
        End Function

    End Class
End Namespace
