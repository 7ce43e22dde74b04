// Stand-in for the ERP's data API (SAPbobsCOM): the metadata objects. They create real schema in the company
// database (user tables "@NAME", columns "U_x", indexes for user keys) and keep their rows in the host's
// metadata tables (OUTB, CUFD/UFD1, OUKD/UKD1, OUDO/UDO1/UDO2, OUQR, OQCN, CSHS, OUPT/UPT1).
// "Already exists" is reported with the codes the add-on tests for: -2035 (table, field, UDO), -1 (key), -5002 (query).
using System;
using System.Linq;

namespace SAPbobsCOM
{
    public class UserTablesMD : BusinessObject
    {
        internal UserTablesMD(Company c) : base(c, "OUTB", "TableName") { }
        public string TableName { get => S("TableName"); set => Put("TableName", value); }
        public string TableDescription { get => S("Descr"); set => Put("Descr", value); }
        public BoUTBTableType TableType { get => (BoUTBTableType)I("ObjectType"); set => Put("ObjectType", (int)value); }

        public override int Add() => Try(() =>
        {
            var t = "@" + TableName;
            if (Db.TableExists(t)) throw new DataApiException(-2035, "This entry already exists in the following tables (@" + TableName + ")");
            // Only these columns are created. Document and document-lines tables fall to the
            // default Code/Name shape. The ERP gives document tables DocEntry and DocNum, and
            // gives all UDO tables further system columns such as Object, LogInst, UserSign and
            // CreateDate.
            switch (TableType)
            {
                case BoUTBTableType.bott_MasterDataLines:
                    Db.Exec("CREATE TABLE \"" + t + "\" (Code nvarchar(50) NOT NULL, LineId int NOT NULL, Object nvarchar(20), PRIMARY KEY (Code, LineId))"); break;
                case BoUTBTableType.bott_MasterData:
                    Db.Exec("CREATE TABLE \"" + t + "\" (Code nvarchar(50) NOT NULL PRIMARY KEY, Name nvarchar(100), DocEntry int)"); break;
                default:
                    Db.Exec("CREATE TABLE \"" + t + "\" (Code nvarchar(50) NOT NULL PRIMARY KEY, Name nvarchar(100))"); break;
            }
            Insert(Db, Table, row);
        });

        public override int Remove() => Try(() =>
        {
            var t = "@" + TableName;
            Db.Exec("DROP TABLE \"" + t + "\"");
            foreach (var m in new[] { "CUFD", "UFD1" }) Db.Exec("DELETE FROM " + m + " WHERE TableID = @p0", t);
            foreach (var m in new[] { "OUKD", "UKD1" }) Db.Exec("DELETE FROM " + m + " WHERE TableName = @p0", t);
            Db.Exec("DELETE FROM OUTB WHERE TableName = @p0", TableName);
        });
    }

    public class UserFieldsMD : BusinessObject
    {
        const string Types = "AMNDB";
        internal UserFieldsMD(Company c) : base(c, "CUFD", "TableID", "FieldID") { ValidValues = new ValidValuesMD(this); }
        public string TableName { get => S("TableID"); set => Put("TableID", value); }
        public int FieldID => I("FieldID");
        public string Name { get => S("AliasID"); set => Put("AliasID", value); }
        public string Description { get => S("Descr"); set => Put("Descr", value); }
        public BoFieldTypes Type { get => FromCode<BoFieldTypes>(S("TypeID"), Types); set => Put("TypeID", ToCode(value, Types)); }
        public BoFldSubTypes SubType { get => S("EditType").Trim() == "" ? BoFldSubTypes.st_None : (BoFldSubTypes)S("EditType")[0]; set => Put("EditType", value == BoFldSubTypes.st_None ? " " : ((char)(int)value).ToString()); }
        public int EditSize { get => I("EditSize"); set => Put("EditSize", value); }
        public BoYesNoEnum Mandatory { get => YN("NotNull"); set => PutYN("NotNull", value); }
        public string DefaultValue { get => S("Dflt"); set => Put("Dflt", value); }
        public string LinkedTable { get => S("RTable"); set => Put("RTable", value); }
        public ValidValuesMD ValidValues { get; }

        string SqlType()
        {
            switch (Type)
            {
                case BoFieldTypes.db_Memo: return "ntext";
                case BoFieldTypes.db_Numeric: return "int";
                case BoFieldTypes.db_Date: return SubType == BoFldSubTypes.st_Time ? "int" : "datetime";
                case BoFieldTypes.db_Float: return "numeric(19,6)";
                default: return "nvarchar(" + (EditSize > 0 ? EditSize : 10) + ")";
            }
        }

        internal override void Numbering()
        {
            if (!Db.TableExists(TableName)) throw new DataApiException(-10, "Invalid table name (" + TableName + ")");
            if (Db.ColumnExists(TableName, "U_" + Name)) throw new DataApiException(-2035, "This entry already exists in the following tables (" + TableName + ".U_" + Name + ")");
            var dflt = string.IsNullOrEmpty(DefaultValue) ? "" : " DEFAULT '" + DefaultValue.Replace("'", "''") + "'";
            foreach (var t in Documents.Kin(TableName))
                if (Db.TableExists(t) && !Db.ColumnExists(t, "U_" + Name)) Db.Exec("ALTER TABLE \"" + t + "\" ADD COLUMN \"U_" + Name + "\" " + SqlType() + dflt);
            Put("FieldID", Convert.ToInt32(Db.Scalar("SELECT IFNULL(MAX(FieldID) + 1, 0) FROM CUFD WHERE TableID = @p0", TableName)));
            if (!row.ContainsKey("TypeID")) Type = BoFieldTypes.db_Alpha;
            // A journal entry's user field is its voucher's too (OJDT/OBTF, JDT1/BTF1), as in the ERP.
            if (JournalVouchers.Twins.TryGetValue(TableName, out var twin) && !Db.ColumnExists(twin, "U_" + Name))
                Db.Exec("ALTER TABLE \"" + twin + "\" ADD COLUMN \"U_" + Name + "\" " + SqlType() + dflt);
        }

        public override int Remove() => Try(() =>
        {
            foreach (var t in Documents.Kin(TableName))
                if (Db.ColumnExists(t, "U_" + Name)) Db.Exec("ALTER TABLE \"" + t + "\" DROP COLUMN \"U_" + Name + "\"");
            ValidValues.Delete(this);
            Db.Exec("DELETE FROM CUFD WHERE TableID = @p0 AND FieldID = @p1", TableName, FieldID);
        });
    }

    public class ValidValuesMD : LineSet
    {
        internal ValidValuesMD(UserFieldsMD f) : base(f, "UFD1", "IndexID", "TableID", "FieldID") { }
        public string Value { get => S("FldValue"); set => Put("FldValue", value); }
        public string Description { get => S("Descr"); set => Put("Descr", value); }
    }

    public class UserKeysMD : BusinessObject
    {
        internal UserKeysMD(Company c) : base(c, "OUKD", "TableName", "KeyId") { Elements = new UserKeysMD_Elements(this); }
        public string TableName { get => S("TableName"); set => Put("TableName", value); }
        public int KeyIndex => I("KeyId");
        public string KeyName { get => S("KeyName"); set => Put("KeyName", value); }
        public BoYesNoEnum Unique { get => YN("UniqueKey"); set => PutYN("UniqueKey", value); }
        public UserKeysMD_Elements Elements { get; }

        string SqlTable => !TableName.StartsWith("@") && Db.TableExists("@" + TableName) ? "@" + TableName : TableName;

        internal override void Numbering()
        {
            TableName = SqlTable;
            if (Db.Scalar("SELECT COUNT(*) FROM OUKD WHERE TableName = @p0 AND KeyName = @p1", TableName, KeyName).ToString() != "0")
                throw new DataApiException(-1, "Key " + KeyName + " already exists on " + TableName);
            var cols = Elements.rows.Select(r => r.TryGetValue("ColAlias", out var a) ? a as string : null).Where(a => !string.IsNullOrEmpty(a));
            Db.Exec("CREATE " + (Unique == BoYesNoEnum.tYES ? "UNIQUE " : "") + "INDEX \"" + TableName + "_" + KeyName + "\" ON \"" + TableName + "\" (" +
                    string.Join(", ", cols.Select(a => "\"U_" + a + "\"")) + ")");
            Put("KeyId", Db.NextNumber("OUKD", "KeyId", "WHERE TableName = @p0", TableName));
        }

        public override int Remove() => Try(() =>
        {
            Db.Exec("DROP INDEX \"" + TableName + "_" + KeyName + "\"");
            Elements.Delete(this);
            Db.Exec("DELETE FROM OUKD WHERE TableName = @p0 AND KeyId = @p1", TableName, KeyIndex);
        });
    }

    public class UserKeysMD_Elements : LineSet
    {
        internal UserKeysMD_Elements(UserKeysMD k) : base(k, "UKD1", "ElementID", "TableName", "KeyId") { }
        public string ColumnAlias { get => S("ColAlias"); set => Put("ColAlias", value); }
    }

    public class UserObjectsMD : BusinessObject
    {
        internal UserObjectsMD(Company c) : base(c, "OUDO", "Code")
        {
            FindColumns = new UserObjectMD_FindColumns(this);
            ChildTables = new UserObjectMD_ChildTables(this);
        }
        public string Code { get => S("Code"); set => Put("Code", value); }
        public string Name { get => S("Name"); set => Put("Name", value); }
        public string TableName { get => S("TableName"); set => Put("TableName", value); }
        public string LogTableName { get => S("LogTable"); set => Put("LogTable", value); }
        public BoUDOObjType ObjectType { get => (BoUDOObjType)I("TYPE"); set => Put("TYPE", (int)value); }
        public BoYesNoEnum CanCancel { get => YN("CanCancel"); set => PutYN("CanCancel", value); }
        public BoYesNoEnum CanClose { get => YN("CanClose"); set => PutYN("CanClose", value); }
        public BoYesNoEnum CanDelete { get => YN("CanDelete"); set => PutYN("CanDelete", value); }
        public BoYesNoEnum CanFind { get => YN("CanFind"); set => PutYN("CanFind", value); }
        public BoYesNoEnum CanLog { get => YN("CanLog"); set => PutYN("CanLog", value); }
        public UserObjectMD_FindColumns FindColumns { get; }
        public UserObjectMD_ChildTables ChildTables { get; }

        internal override void Numbering()
        {
            if (Db.Scalar("SELECT COUNT(*) FROM OUDO WHERE Code = @p0", Code).ToString() != "0")
                throw new DataApiException(-2035, "This entry already exists in the following tables (OUDO)");
            if (!Db.TableExists("@" + TableName)) throw new DataApiException(-10, "Invalid table name (" + TableName + ")");
        }
    }

    public class UserObjectMD_FindColumns : LineSet
    {
        internal UserObjectMD_FindColumns(UserObjectsMD o) : base(o, "UDO2", "ColumnNumber", "Code") { }
        public string ColumnAlias { get => S("ColAlias"); set => Put("ColAlias", value); }
        public string ColumnDescription { get => S("ColumnDesc"); set => Put("ColumnDesc", value); }
    }

    public class UserObjectMD_ChildTables : LineSet
    {
        internal UserObjectMD_ChildTables(UserObjectsMD o) : base(o, "UDO1", "SonNum", "Code") { }
        public string TableName { get => S("TableName"); set => Put("TableName", value); }
        public string LogTableName { get => S("LogName"); set => Put("LogName", value); }
    }

    public class UserQueries : BusinessObject
    {
        internal UserQueries(Company c) : base(c, "OUQR", "IntrnalKey", "QCategory") { }
        public int InternalKey => I("IntrnalKey");
        public int QueryCategory { get => I("QCategory"); set => Put("QCategory", value); }
        public string QueryDescription { get => S("QName"); set => Put("QName", value); }
        public string Query { get => S("QString"); set => Put("QString", value); }

        internal override void Numbering()
        {
            if (Db.Scalar("SELECT COUNT(*) FROM OUQR WHERE QCategory = @p0 AND QName = @p1", QueryCategory, QueryDescription).ToString() != "0")
                throw new DataApiException(-5002, "Query name already exists in this category");
            Put("IntrnalKey", Db.NextNumber("OUQR", "IntrnalKey"));
        }
    }

    public class QueryCategories : BusinessObject
    {
        internal QueryCategories(Company c) : base(c, "OQCN", "CategoryId") { }
        public int Code => I("CategoryId");
        public string Name { get => S("CatName"); set => Put("CatName", value); }
        public string Permissions { get => S("PermMask"); set => Put("PermMask", value); }
        internal override void Numbering() => Put("CategoryId", Db.NextNumber("OQCN", "CategoryId"));
    }

    public class FormattedSearches : BusinessObject
    {
        internal FormattedSearches(Company c) : base(c, "CSHS", "IndexID") { }
        public int Index => I("IndexID");
        public string FormID { get => S("FormID"); set => Put("FormID", value); }
        public string ItemID { get => S("ItemID"); set => Put("ItemID", value); }
        public string ColumnID { get => S("ColID"); set => Put("ColID", value); }
        public BoFormattedSearchActionEnum Action { get => (BoFormattedSearchActionEnum)I("Action"); set => Put("Action", (int)value); }
        public int QueryID { get => I("QueryId"); set => Put("QueryId", value); }
        public BoYesNoEnum Refresh { get => YN("Refresh"); set => PutYN("Refresh", value); }
        public BoYesNoEnum ForceRefresh { get => YN("FrceRfrsh"); set => PutYN("FrceRfrsh", value); }
        public string FieldID { get => S("FieldID"); set => Put("FieldID", value); }
        public BoYesNoEnum ByField { get => YN("ByField"); set => PutYN("ByField", value); }
        /// <summary>
        /// Only the next IndexID is assigned, so a second search for the same FormID, ItemID and
        /// ColumnID is stored as well. The DI API rejects that one as an entry that already exists.
        /// </summary>
        internal override void Numbering() => Put("IndexID", Db.NextNumber("CSHS", "IndexID"));
    }

    public class UserPermissionTree : BusinessObject
    {
        internal UserPermissionTree(Company c) : base(c, "OUPT", "AbsId") { UserPermissionForms = new UserPermissionForms(this); }
        public string PermissionID { get => S("AbsId"); set => Put("AbsId", value); }
        public string Name { get => S("Name"); set => Put("Name", value); }
        public string ParentID { get => S("ParentID"); set => Put("ParentID", value); }
        public BoUPTOptions Options { get => (BoUPTOptions)I("Options"); set => Put("Options", (int)value); }
        public UserPermissionForms UserPermissionForms { get; }
    }

    public class UserPermissionForms : LineSet
    {
        internal UserPermissionForms(UserPermissionTree t) : base(t, "UPT1", "LineNum", "PermId") { }
        public string FormType { get => S("FormType"); set => Put("FormType", value); }
    }

    /// <summary>Company.UserTables: each user table as a business object, by name without '@'.</summary>
    public class UserTables
    {
        readonly Company company;
        internal UserTables(Company c) { company = c; }
        public UserTable Item(object Index) => new UserTable(company, "@" + Convert.ToString(Index));
    }

    public class UserTable : BusinessObject
    {
        internal UserTable(Company c, string table) : base(c, table, "Code")
        {
            if (!c.Db.TableExists(table)) throw new System.Runtime.InteropServices.COMException("UserTables - Invalid table name " + table, -1);
        }
        public string Code { get => S("Code"); set => Put("Code", value); }
        public string Name { get => S("Name"); set => Put("Name", value); }
    }
}
