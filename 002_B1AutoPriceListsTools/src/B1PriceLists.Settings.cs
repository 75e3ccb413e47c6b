/*
 * Keeps the update settings of one instance of one company: the scalar properties, plus three
 * grids stored as parallel string columns in _Columns. Entries flattens all of it into named text
 * values and Load reads such values back. Load serves both the serialization constructor (fed by
 * GetObjectData) and LoadFromRegistry. LoadFromUDT and SaveToUDT keep the object binary-serialized
 * and base64-encoded in U_Params of the user table row whose Code is the instance number.
 * CreateInstance, SetStandardInstance and DeleteFromUDT work on those rows through the same load
 * and save.
 */
namespace B1_AutoPriceLists_Tools
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.IO;
    using System.Reflection;
    using System.Runtime.CompilerServices;
    using System.Runtime.Serialization;
    using System.Runtime.Serialization.Formatters.Binary;
    using System.Windows.Forms;
    using IXVINOR_GeneralServiceSettings;
    using Microsoft.VisualBasic.CompilerServices;

    /// <summary>
    /// The settings of one instance of the updates for one company: what each update run does,
    /// kept as one row of the company's user table @IXVINOR_B1APL (Code = the instance, 0 being the
    /// standard one). Former versions kept them in the registry, under ConfigSociété\company.
    /// </summary>
    [Serializable]
    public partial class B1PriceLists
    {
        /// <summary>
        /// Given bare to UserTables.Item; the SQL in LoadInstances adds the '@' that table names
        /// need in queries.
        /// </summary>
        private const string UDTName = "IXVINOR_B1APL";
        /// <summary>
        /// Each company has its own subsection under this one, named by its database.
        /// </summary>
        private const string RegistrySection = "ConfigSociété";

        /// <summary>
        /// Disassembly shares a production BoM's value over its components instead of reading each
        /// component's list.
        /// </summary>
        public enum en_UpdateNomenclatureProdComp_CalculationMethod
        {
            Standard = 0,
            Disassembly = 1
        }

        public enum en_DisassemblyBoM_VentilationType
        {
            Quantity = 0,
            Value = 1
        }

        /// <summary>
        /// Any value other than Value gives the quantity label.
        /// </summary>
        public static string en_DisassemblyBoM_VentilationType_ToString(en_DisassemblyBoM_VentilationType pType)
        {
            return (pType == en_DisassemblyBoM_VentilationType.Value) ? "Au prorata de la valeur des composants" : "Au prorata des quantités";
        }

        /// <summary>
        /// Exact match on the label only; any other text, including empty or null, falls back to
        /// Quantity.
        /// </summary>
        public static en_DisassemblyBoM_VentilationType en_DisassemblyBoM_VentilationType_ToEnum(string pText)
        {
            return (pText == en_DisassemblyBoM_VentilationType_ToString(en_DisassemblyBoM_VentilationType.Value)) ? en_DisassemblyBoM_VentilationType.Value : en_DisassemblyBoM_VentilationType.Quantity;
        }

        /// <summary>
        /// Written and read with the other settings, but LoadFromUDT and LoadFromRegistry overwrite
        /// it afterwards, so the stored value never wins.
        /// </summary>
        public string DBName { get; set; } = "";
        /// <summary>
        /// 0 is the standard instance; also overwritten on load by the row's Code.
        /// </summary>
        public int Instance { get; set; }

        public bool UpdatePricesFromSQL { get; set; }
        public bool SQL_Do_Precalcul { get; set; }
        public string SQL_Precalcul { get; set; } = "";
        public bool SQL_LoadItemSpecificZUMode { get; set; }
        public string SQL_LoadItemSpecificZU { get; set; } = "";
        public string SQL_LoadItemComplement { get; set; } = "";

        public bool UpdatePricesFromZU { get; set; }
        public bool ZU_Do_Precalcul { get; set; }
        public string ZU_Precalcul { get; set; } = "";

        public bool UpdateZULots { get; set; }
        public bool Lots_Do_Precalcul { get; set; }
        public string Lots_Precalcul { get; set; } = "";

        public bool UpdateBasePriceOnDoc { get; set; }
        public bool UpdateQuotation { get; set; }
        public bool UpdateOrders { get; set; }
        public bool UpdateDeliveries { get; set; }
        public bool UpdateReturns { get; set; }
        public bool UpdateInvoices { get; set; }
        public bool UpdateCreditNotes { get; set; }
        /// <summary>
        /// A SQL condition that UpdateDocuments appends to the document query; empty selects every
        /// document of the ticked kinds.
        /// </summary>
        public string DocumentToUpdate { get; set; } = "";
        public string BasePriceListDoc { get; set; } = "";
        public bool UseBasePriceListDoc2 { get; set; }
        public string BasePriceListDoc2 { get; set; } = "";
        public bool UpdateBasePriceDocsFromLots { get; set; }
        public string BasePriceZULots { get; set; } = "";
        public bool BasePriceFromQuery { get; set; }
        public string BasePriceQuery { get; set; } = "";
        public string BasePricePrecalcul { get; set; } = "";

        public bool UpdateNomenclatureCostPrice { get; set; }
        public string BasePriceNomenclautreComponents { get; set; } = "";
        public string TargetPriceListNomenclatures { get; set; } = "";
        public bool UpdateNomenclatureConvertDPA { get; set; }
        public bool UpdateNomenclatureVteCostPrice { get; set; }
        public string BasePriceNomenclautreVteComponents { get; set; } = "";
        public string TargetPriceListNomenclaturesVte { get; set; } = "";
        public bool UpdateNomenclatureVteConvertDPA { get; set; }
        public bool UpdateNomenclatureCompPrice { get; set; }
        public bool UpdateNomenclatureAssComp { get; set; }
        public bool UpdateNomenclatureModelComp { get; set; }
        public bool UpdateNomenclatureVentesComp { get; set; }
        public bool UpdateNomenclatureProdComp { get; set; }
        /// <summary>
        /// Saved as the enum's name by Convert.ToString and read back by Enum.Parse.
        /// </summary>
        public en_UpdateNomenclatureProdComp_CalculationMethod UpdateNomenclatureProdComp_CalculationMethod { get; set; }
        public string DisassemblyBoM_BasePrice { get; set; } = "";
        public en_DisassemblyBoM_VentilationType DisassemblyBoM_VentilationType { get; set; }

        public bool UpdateUnitPriceOnDoc { get; set; }
        public bool UpdateUnitPriceOnPurchaseOrders { get; set; }
        public bool UpdateUnitPriceOnPurchaseQuotations { get; set; }
        public bool UpdateUnitPriceOnSalesOrders { get; set; }
        public bool UpdateUnitPriceOnSalesQuotations { get; set; }
        public string UnitPriceListSalesDoc { get; set; } = "";
        public string UnitPriceListPurDoc { get; set; } = "";
        public string UnitPricePurchaseDocumentToUpdate { get; set; } = "";
        public string UnitPriceSalesDocumentToUpdate { get; set; } = "";
        public bool UnitPriceListSalesDocQueryMode { get; set; }
        public string UnitPriceListSalesDocQuery { get; set; } = "";
        public bool UnitPriceListPurDocQueryMode { get; set; }
        public string UnitPriceListPurDocQuery { get; set; } = "";

        // The rows of the three grids, by column; each grid is named by the entry of its row count.
        private readonly Dictionary<string, List<string>> _Columns = new Dictionary<string, List<string>>();
        /// <summary>
        /// Key: the entry name of the grid's row count. The first column of each array gives the
        /// row count, in Entries and in the count properties, so the Add methods must fill every
        /// column of a grid together.
        /// </summary>
        private static readonly Dictionary<string, string[]> Grids = new Dictionary<string, string[]>
        {
            { "ZU_ListCount", new[] { "ZU_ListName", "ZU_Src", "ZU_Devise" } },
            { "SQL_ListCount", new[] { "SQL_ListName", "SQL_Src" } },
            { "Lots_ZUCount", new[] { "Lots_ZUName", "Lots_Src" } }
        };

        /// <summary>
        /// Gives every column an empty list up front, so lookups by column name never miss; Load
        /// only appends rows, so it needs a fresh object.
        /// </summary>
        public B1PriceLists()
        {
            foreach (string[] columns in Grids.Values)
            {
                foreach (string column in columns)
                {
                    this._Columns[column] = new List<string>();
                }
            }
        }

        /// <summary>
        /// Every value written by GetObjectData is a string, hence the cast. A name that is absent
        /// maps to null, which Load treats as keep the default.
        /// </summary>
        protected B1PriceLists(SerializationInfo info, StreamingContext context) : this()
        {
            Dictionary<string, string> entries = new Dictionary<string, string>();
            foreach (SerializationEntry entry in info)
            {
                entries[entry.Name] = (string) entry.Value;
            }
            this.Load(name => entries.ContainsKey(name) ? entries[name] : null);
        }

        /// <summary>
        /// One string value per entry of Entries, grid cells included.
        /// </summary>
        public void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            foreach (KeyValuePair<string, string> entry in this.Entries())
            {
                info.AddValue(entry.Key, entry.Value);
            }
        }

        #region Lignes des grilles
        /// <summary>
        /// Reads the list name of a row of the ZU grid. An index out of range throws from the List.
        /// </summary>
        [IndexerName("ZU_ListName")]
        public string this[int index]
        {
            get { return this._Columns["ZU_ListName"][index]; }
        }

        public int ZU_ListCount
        {
            get { return this._Columns["ZU_ListName"].Count; }
        }

        public string ZU_Src(int index)
        {
            return this._Columns["ZU_Src"][index];
        }

        /// <summary>
        /// Same value as ZU_Src, under the accessor-style name.
        /// </summary>
        public string get_ZU_Src(int index)
        {
            return this._Columns["ZU_Src"][index];
        }

        public string ZU_Devise(int index)
        {
            return this._Columns["ZU_Devise"][index];
        }

        public string get_ZU_Devise(int index)
        {
            return this._Columns["ZU_Devise"][index];
        }

        /// <summary>
        /// Appends one row to all three ZU columns. A null currency is stored as "". A null name or
        /// source is kept as null here, but comes back as "" after a save and a load, because Load
        /// replaces missing cells with "".
        /// </summary>
        public void AddPriceList_FromZU(string pListName, string pZU, string pCurrency)
        {
            this._Columns["ZU_ListName"].Add(pListName);
            this._Columns["ZU_Src"].Add(pZU);
            this._Columns["ZU_Devise"].Add(pCurrency ?? "");
        }

        public int SQL_ListCount
        {
            get { return this._Columns["SQL_ListName"].Count; }
        }

        public string SQL_ListName(int index)
        {
            return this._Columns["SQL_ListName"][index];
        }

        public string get_SQL_ListName(int index)
        {
            return this._Columns["SQL_ListName"][index];
        }

        public string SQL_Src(int index)
        {
            return this._Columns["SQL_Src"][index];
        }

        public string get_SQL_Src(int index)
        {
            return this._Columns["SQL_Src"][index];
        }

        /// <summary>
        /// Appends to both SQL columns together, keeping them the same length.
        /// </summary>
        public void AddPriceList_FromSQL(string pListName, string pSQL)
        {
            this._Columns["SQL_ListName"].Add(pListName);
            this._Columns["SQL_Src"].Add(pSQL);
        }

        public int Lots_ZUCount
        {
            get { return this._Columns["Lots_ZUName"].Count; }
        }

        public string Lots_ZUName(int index)
        {
            return this._Columns["Lots_ZUName"][index];
        }

        public string Lots_Src(int index)
        {
            return this._Columns["Lots_Src"][index];
        }

        /// <summary>
        /// Appends to both batch columns together, keeping them the same length.
        /// </summary>
        public void AddZULots(string pZUName, string pSQL)
        {
            this._Columns["Lots_ZUName"].Add(pZUName);
            this._Columns["Lots_Src"].Add(pSQL);
        }
        #endregion

        #region Lecture et écriture
        // Every setting as text, by name: the properties, then each grid as its row count and one
        // entry per cell (e.g. SQL_ListCount, SQL_ListName0, SQL_Src0...).
        private IEnumerable<KeyValuePair<string, string>> Entries()
        {
            // Only writable properties are read. The get-only counts (ZU_ListCount and the others)
            // share their names with the grid keys and are written once by the grid loop below.
            // The read-only indexer is skipped too.
            foreach (PropertyInfo property in typeof(B1PriceLists).GetProperties())
            {
                if (property.CanWrite)
                {
                    // Booleans become "True"/"False" and enums their names; Load parses both forms
                    // back.
                    yield return new KeyValuePair<string, string>(property.Name, Convert.ToString(property.GetValue(this, null)));
                }
            }
            foreach (KeyValuePair<string, string[]> grid in Grids)
            {
                // The first column's length stands for the whole grid.
                int count = this._Columns[grid.Value[0]].Count;
                yield return new KeyValuePair<string, string>(grid.Key, count.ToString());
                for (int row = 0; row < count; row++)
                {
                    foreach (string column in grid.Value)
                    {
                        // For example, the second ZU row gives ZU_ListName1, ZU_Src1 and
                        // ZU_Devise1.
                        yield return new KeyValuePair<string, string>(column + row.ToString(), this._Columns[column][row]);
                    }
                }
            }
        }

        // Reads the settings that pGet gives (null or "" keeps the default).
        private void Load(Func<string, string> pGet)
        {
            foreach (PropertyInfo property in typeof(B1PriceLists).GetProperties())
            {
                // Read-only properties are never asked for, matching what Entries writes.
                string value = property.CanWrite ? pGet(property.Name) : null;
                // Null or empty keeps the default, so a missing boolean stays false and a missing
                // string stays "".
                if (!string.IsNullOrEmpty(value))
                {
                    Type type = property.PropertyType;
                    // Booleans go through Conversions.ToBoolean, which takes "True"/"False" and
                    // numeric text. Enums are parsed by name. Anything else goes through
                    // ChangeType, e.g. Instance "3" gives 3.
                    property.SetValue(this, type.IsEnum ? Enum.Parse(type, value) : Convert.ChangeType(type == typeof(bool) ? (object) Conversions.ToBoolean(value) : value, type), null);
                }
            }
            foreach (KeyValuePair<string, string[]> grid in Grids)
            {
                // The "0" prefix makes a missing count read as 0; a stored "3" becomes "03", which
                // gives 3 rows.
                int count = Conversions.ToInteger("0" + pGet(grid.Key));
                for (int row = 0; row < count; row++)
                {
                    foreach (string column in grid.Value)
                    {
                        // A missing cell becomes "", so each column still gets count entries.
                        this._Columns[column].Add(pGet(column + row.ToString()) ?? "");
                    }
                }
            }
        }

        /// <summary>
        /// The settings of an instance of the company, or null when that instance has none.
        /// </summary>
        public static B1PriceLists LoadFromUDT(string pDBName, int pInstance, SAPbobsCOM.Company pCompany = null)
        {
            // A given company connection is used as it is; otherwise one is opened for pDBName.
            SAPbobsCOM.UserTable table = (pCompany ?? B1AutoPriceLists_Tools.GetConnection(pDBName, null)).UserTables.Item(UDTName);
            // Rows are keyed by the instance number as text, e.g. "0" for the standard instance.
            if (!table.GetByKey(pInstance.ToString()))
            {
                return null;
            }
            // U_Params holds the base64 text of the binary-serialized object, as written by
            // SaveToUDT.
            B1PriceLists settings = (B1PriceLists) new BinaryFormatter().Deserialize(new MemoryStream(Convert.FromBase64String(Conversions.ToString(table.UserFields.Fields.Item("U_Params").Value))));
            // The arguments override the values stored in the row, so the row's key decides the
            // instance.
            settings.DBName = pDBName;
            settings.Instance = pInstance;
            return settings;
        }

        public void SaveToUDT()
        {
            SAPbobsCOM.Company company = B1AutoPriceLists_Tools.GetConnection(this.DBName, null);
            SAPbobsCOM.UserTable table = company.UserTables.Item(UDTName);
            // Decides between Update and Add below; it also positions the table on the existing
            // row.
            bool exists = table.GetByKey(this.Instance.ToString());
            MemoryStream stream = new MemoryStream();
            // Serialized before Code and Name are set; the Instance property goes into the stored
            // data too.
            new BinaryFormatter().Serialize(stream, this);
            table.Code = this.Instance.ToString();
            // Instance 3, for example, is named "Instance 3".
            table.Name = (this.Instance == 0) ? "Standard" : "Instance " + this.Instance.ToString();
            table.UserFields.Fields.Item("U_Params").Value = Convert.ToBase64String(stream.ToArray());
            // The DI API returns 0 on success; any other value raises an exception with its last
            // error text.
            if ((exists ? table.Update() : table.Add()) != 0)
            {
                throw new Exception("Erreur lors de l'enregistrement du paramétrage de la société " + this.DBName + " : " + company.GetLastErrorDescription());
            }
        }

        public void DeleteFromUDT()
        {
            SAPbobsCOM.Company company = B1AutoPriceLists_Tools.GetConnection(this.DBName, null);
            SAPbobsCOM.UserTable table = company.UserTables.Item(UDTName);
            // A missing row is not an error; only a refused Remove throws.
            if (table.GetByKey(this.Instance.ToString()) && (table.Remove() != 0))
            {
                throw new Exception("Erreur lors de la suppression du paramétrage de la société " + this.DBName + " : " + company.GetLastErrorDescription());
            }
        }

        /// <summary>
        /// The instances of the company: Code (0 = the standard one) and Name.
        /// </summary>
        public static DataTable LoadInstances(string pDBName)
        {
            DataTable instances = new DataTable();
            // Typed as int so the sort below is numeric, putting 2 before 10.
            instances.Columns.Add("Code", typeof(int));
            instances.Columns.Add("Name", typeof(string));
            SAPbobsCOM.Recordset recordset = (SAPbobsCOM.Recordset) B1AutoPriceLists_Tools.GetConnection(pDBName, null).GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset);
            recordset.DoQuery("SELECT \"Code\", \"Name\" FROM \"@" + UDTName + "\"");
            while (!recordset.EoF)
            {
                instances.Rows.Add(Conversions.ToInteger(recordset.Fields.Item(0).Value), recordset.Fields.Item(1).Value);
                recordset.MoveNext();
            }
            instances.DefaultView.Sort = "Code";
            // The view's sort is applied to the returned copy.
            return instances.DefaultView.ToTable();
        }

        /// <summary>
        /// A new instance of the company, with the settings of the standard one. Returns its number,
        /// or -1 when the company has no standard instance.
        /// </summary>
        public static int CreateInstance(string pDBName)
        {
            // The new instance starts as a copy of the standard one, with Instance 0.
            B1PriceLists settings = LoadFromUDT(pDBName, 0, null);
            if (settings == null)
            {
                return -1;
            }
            // New number = highest existing Code + 1; codes 0, 1 and 4 give 5.
            foreach (DataRow row in LoadInstances(pDBName).Rows)
            {
                settings.Instance = Math.Max(settings.Instance, (int) row["Code"]);
            }
            settings.Instance++;
            // No row has that Code yet, so SaveToUDT adds one.
            settings.SaveToUDT();
            return settings.Instance;
        }

        /// <summary>
        /// Makes an instance the standard one: its settings and those of the standard instance
        /// change places.
        /// </summary>
        public static bool SetStandardInstance(string pDBName, int pInstance)
        {
            B1PriceLists standard = LoadFromUDT(pDBName, 0, null);
            B1PriceLists other = LoadFromUDT(pDBName, pInstance, null);
            // Instance 0 cannot swap with itself. Either row missing also gives false, before
            // anything is written.
            if ((pInstance == 0) || (standard == null) || (other == null))
            {
                return false;
            }
            // Both rows are loaded before either is saved, so the second save cannot read what the
            // first one wrote. SaveToUDT also recomputes each row's Name from its new number.
            standard.Instance = pInstance;
            other.Instance = 0;
            standard.SaveToUDT();
            other.SaveToUDT();
            return true;
        }

        /// <summary>
        /// The settings that former versions kept in the registry for a company (section
        /// ConfigSociété\company, one value per setting), as its standard instance.
        /// </summary>
        public static B1PriceLists LoadFromRegistry(string pSection)
        {
            B1PriceLists settings = new B1PriceLists();
            // Each setting is read under the same name that Entries uses, with "" as the default,
            // so missing values keep their defaults and missing grid counts give empty grids.
            settings.Load(name => IXVINOR_ClassLib.Objets.GlobalGetSetting(B1AutoPriceLists_Tools.AppName, RegistrySection + "\\" + pSection, name, "", null));
            // The registry subsection is named after the company, so it stands for DBName.
            settings.DBName = pSection;
            settings.Instance = 0;
            return settings;
        }

        public void DeleteFromRegistry(bool pThrowIfMissing)
        {
            // Removes the company's whole subsection, not single values; pThrowIfMissing is handed
            // on unchanged.
            IXVINOR_ClassLib.Objets.GlobalDropSetting(B1AutoPriceLists_Tools.AppName, RegistrySection, this.DBName, pThrowIfMissing, null);
        }
        #endregion

        /// <summary>
        /// Writes a line to the log at its level and, when given, shows it in the status label and
        /// lets the program refresh its window.
        /// </summary>
        public void addlogs(string pMessage, clsGeneralSetting.Logger.En_LogDetail pLevel, ToolStripStatusLabel pInfos, object pMyApp)
        {
            // The log line carries the company prefix; the status label shows the bare message.
            B1AutoPriceLists_Tools.logger.AddLog(this.DBName + " : " + pMessage, pLevel);
            if (pInfos != null)
            {
                pInfos.Text = pMessage;
                if (pMyApp != null)
                {
                    // Called late-bound, so any object with a doEvents method will do; it is only
                    // called when a status label is given as well.
                    NewLateBinding.LateCall(pMyApp, null, "doEvents", new object[0], null, null, null, true);
                }
            }
        }
    }
}
