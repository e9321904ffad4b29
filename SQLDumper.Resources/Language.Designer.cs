#pragma warning disable 1591

namespace SQLDumper.Resources {
    
    
    /// <summary>
    ///   Класс ресурса со строгой типизацией для поиска локализованных строк и т.д.
    /// </summary>
    // Этот класс создан автоматически классом StronglyTypedResourceBuilder
    // с помощью такого средства, как ResGen или Visual Studio.
    // Чтобы добавить или удалить член, измените файл .ResX и снова запустите ResGen
    // с параметром /str или перестройте свой проект VS.
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0")]
    public class Language {
        
        private static global::System.Resources.ResourceManager resourceMan;
        
        private static global::System.Globalization.CultureInfo resourceCulture;
        
        [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        internal Language() {
        }
        
        /// <summary>
        ///   Возврат кэшированного экземпляра ResourceManager, используемого этим классом.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("SQLDumper.Resources.Language", typeof(Language).Assembly);
                    resourceMan = temp;
                }
                return resourceMan;
            }
        }
        
        /// <summary>
        ///   Перезаписывает свойство CurrentUICulture текущего потока для всех
        ///   обращений к ресурсу с помощью этого класса ресурса со строгой типизацией.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public static global::System.Globalization.CultureInfo Culture {
            get {
                return resourceCulture;
            }
            set {
                resourceCulture = value;
            }
        }
        
        public static string Errors_CheckingConstraints {
            get {
                return ResourceManager.GetString("Errors_CheckingConstraints", resourceCulture);
            }
        }
        
        public static string Errors_DeletingFile {
            get {
                return ResourceManager.GetString("Errors_DeletingFile", resourceCulture);
            }
        }
        
        public static string Errors_DumpQuery {
            get {
                return ResourceManager.GetString("Errors_DumpQuery", resourceCulture);
            }
        }
        
        public static string Errors_DumpTable {
            get {
                return ResourceManager.GetString("Errors_DumpTable", resourceCulture);
            }
        }
        
        public static string Errors_GenericError {
            get {
                return ResourceManager.GetString("Errors_GenericError", resourceCulture);
            }
        }
        
        public static string Errors_InitializingDump {
            get {
                return ResourceManager.GetString("Errors_InitializingDump", resourceCulture);
            }
        }
        
        public static string Errors_InvalidAuthMethod {
            get {
                return ResourceManager.GetString("Errors_InvalidAuthMethod", resourceCulture);
            }
        }
        
        public static string Errors_KeywordNotAllowed {
            get {
                return ResourceManager.GetString("Errors_KeywordNotAllowed", resourceCulture);
            }
        }
        
        public static string Errors_LoadingTemplates {
            get {
                return ResourceManager.GetString("Errors_LoadingTemplates", resourceCulture);
            }
        }
        
        public static string Errors_ProcessingLine {
            get {
                return ResourceManager.GetString("Errors_ProcessingLine", resourceCulture);
            }
        }
        
        public static string Errors_SavingTemplates {
            get {
                return ResourceManager.GetString("Errors_SavingTemplates", resourceCulture);
            }
        }
        
        public static string Errors_SortingTables {
            get {
                return ResourceManager.GetString("Errors_SortingTables", resourceCulture);
            }
        }
        
        public static string Errors_SQLDumperFailure {
            get {
                return ResourceManager.GetString("Errors_SQLDumperFailure", resourceCulture);
            }
        }
        
        public static string Errors_TSqlError {
            get {
                return ResourceManager.GetString("Errors_TSqlError", resourceCulture);
            }
        }
        
        public static string Errors_UnableToProceed {
            get {
                return ResourceManager.GetString("Errors_UnableToProceed", resourceCulture);
            }
        }
        
        public static string Message_CreationDate {
            get {
                return ResourceManager.GetString("Message_CreationDate", resourceCulture);
            }
        }
        
        public static string Message_Database {
            get {
                return ResourceManager.GetString("Message_Database", resourceCulture);
            }
        }
        
        public static string Message_Dumping {
            get {
                return ResourceManager.GetString("Message_Dumping", resourceCulture);
            }
        }
        
        public static string Message_EndProcessing {
            get {
                return ResourceManager.GetString("Message_EndProcessing", resourceCulture);
            }
        }
        
        public static string Message_NoPrimaryKey {
            get {
                return ResourceManager.GetString("Message_NoPrimaryKey", resourceCulture);
            }
        }
        
        public static string Message_ScriptEngine {
            get {
                return ResourceManager.GetString("Message_ScriptEngine", resourceCulture);
            }
        }
        
        public static string Message_SortingTables {
            get {
                return ResourceManager.GetString("Message_SortingTables", resourceCulture);
            }
        }
        
        public static string Message_Start {
            get {
                return ResourceManager.GetString("Message_Start", resourceCulture);
            }
        }
        
        public static string Message_Table {
            get {
                return ResourceManager.GetString("Message_Table", resourceCulture);
            }
        }
        
        public static string Message_UserInterface {
            get {
                return ResourceManager.GetString("Message_UserInterface", resourceCulture);
            }
        }
        
        public static string Warnings_FilePathNotDefined {
            get {
                return ResourceManager.GetString("Warnings_FilePathNotDefined", resourceCulture);
            }
        }
        
        public static string Warnings_FolderNotDefined {
            get {
                return ResourceManager.GetString("Warnings_FolderNotDefined", resourceCulture);
            }
        }
        
        public static string Warnings_ForceSortingTablesQuestion {
            get {
                return ResourceManager.GetString("Warnings_ForceSortingTablesQuestion", resourceCulture);
            }
        }
        
        public static string Warnings_SelectAtLeastOneItem {
            get {
                return ResourceManager.GetString("Warnings_SelectAtLeastOneItem", resourceCulture);
            }
        }
    }
}

#pragma warning restore 1591
