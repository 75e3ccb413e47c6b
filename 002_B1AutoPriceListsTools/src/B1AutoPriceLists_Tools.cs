namespace B1_AutoPriceLists_Tools
{
    using System;
    using System.Collections;
    using IXVINOR_GeneralServiceSettings;
    using Microsoft.VisualBasic.CompilerServices;

    /// <summary>
    /// Shared services of the add-on: the connection settings kept in the registry, the DI API and
    /// ADO connections to each configured company, the install of the add-on's user tables and
    /// fields, and the log. VB callers use its members unqualified, as those of a module.
    /// </summary>
    [StandardModule]
    public static class B1AutoPriceLists_Tools
    {
        public const string AppName = "B1AutoPriceLists";
        private static clsGeneralSetting _Settings;
        private static readonly Hashtable _Connections = new Hashtable();
        private static readonly Hashtable _ADOConnections = new Hashtable();

        /// <summary>
        /// The log of the runs. Set to null to have it built again from the settings on next use.
        /// </summary>
        public static clsGeneralSetting.Logger _Logger;

        public static clsGeneralSetting.Logger logger
        {
            get
            {
                if (_Logger == null)
                {
                    _Logger = new clsGeneralSetting.Logger(Settings(false).LogFile, Settings(false).LogInFileLevel);
                }
                return _Logger;
            }
        }

        /// <summary>
        /// The company connections saved by the settings window (registry B1AutoPriceLists /
        /// ConfigConnexions / ConnectionSettings), read once and again when pReload is true; a reload
        /// also forgets the connections opened with the former settings.
        /// </summary>
        public static clsGeneralSetting Settings(bool pReload)
        {
            if (pReload || (_Settings == null))
            {
                _Settings = clsGeneralSetting.FromXML(IXVINOR_ClassLib.Objets.GlobalGetSetting(AppName, "ConfigConnexions", "ConnectionSettings", "", null));
                if (_Settings == null)
                {
                    _Settings = new clsGeneralSetting();
                }
                _Connections.Clear();
                _ADOConnections.Clear();
            }
            return _Settings;
        }

        /// <summary>
        /// The connected DI API company of a configured connection, kept for the next calls while it
        /// stays connected. The callers pass null as pOptions, which is not used.
        /// </summary>
        public static SAPbobsCOM.Company GetConnection(string pDBName, object pOptions = null)
        {
            SAPbobsCOM.Company company = (SAPbobsCOM.Company) _Connections[pDBName];
            if ((company != null) && company.Connected)
            {
                return company;
            }
            clsDBSetting setting = Settings(false).DBItem(pDBName);
            try
            {
                if (setting == null)
                {
                    throw new Exception("La connexion " + pDBName + " n'est pas définie dans les paramètres généraux");
                }
                company = new SAPbobsCOM.Company();
                company.Server = setting.Server;
                company.CompanyDB = setting.CompanyDB;
                company.DbServerType = (setting.DbServerType.ToUpper() == "HANA") ? SAPbobsCOM.BoDataServerTypes.dst_HANADB : SAPbobsCOM.BoDataServerTypes.dst_MSSQL2016;
                company.DbUserName = setting.DbUserName;
                company.DbPassword = setting.DbPassword;
                company.UserName = setting.UserName;
                company.Password = setting.Password;
                company.LicenseServer = setting.LicenseServer;
                company.UseTrusted = false;
                if (company.Connect() != 0)
                {
                    throw new Exception(company.GetLastErrorDescription());
                }
            }
            catch (Exception ex)
            {
                throw new Exception("Erreur lors de la récupération de la connexion DI API de la société " + pDBName + " : " + ex.Message, ex);
            }
            _Connections[pDBName] = company;
            return company;
        }

        /// <summary>
        /// Installs in the company what the add-on needs and it lacks: the table of the instances'
        /// settings and the item flag U_IXVINOR_B1APL_TOUPD, from B1AutoPriceLists.o1umd. True once
        /// the company holds them; an install that fails throws.
        /// </summary>
        public static bool CheckInstall_UMD(string pDBName)
        {
            LorriNo.SBOTools.SBOcomp = GetConnection(pDBName, null);
            LorriNo.SBOTools.CheckInstall(IXVINOR_ClassLib.Objets.AppPath(true) + "B1AutoPriceLists.o1umd", false, false, false, false, null, null);
            return LorriNo.SBOTools.UDTExists("IXVINOR_B1APL") && LorriNo.SBOTools.UDFExists("OITM", "IXVINOR_B1APL_TOUPD");
        }

        /// <summary>
        /// Opens the rows of a query on the company database, or on its secondary server when the
        /// query starts with "S:".
        /// </summary>
        public static ADODB.Recordset ExecuteRead(string pSQL, string pDBName)
        {
            bool secondary = pSQL.StartsWith("S:");
            return GetADOcnx(pDBName, secondary).Execute(secondary ? pSQL.Substring(2) : pSQL);
        }

        /// <summary>
        /// Runs a statement on the company database, or on its secondary server when it starts with "S:".
        /// </summary>
        public static void ExecuteProc(string pSQL, string pDBName)
        {
            ExecuteRead(pSQL, pDBName).Close();
        }

        private static ADODB.Connection GetADOcnx(string pDBName, bool pSecondary)
        {
            string key = pDBName + (pSecondary ? "|S" : "");
            ADODB.Connection cn = (ADODB.Connection) _ADOConnections[key];
            if ((cn == null) || (cn.State == ADODB.ObjectStateEnum.adStateClosed))
            {
                cn = Settings(false).DBItem(pDBName).GetADOcnx(!pSecondary);
                _ADOConnections[key] = cn;
            }
            return cn;
        }
    }
}
