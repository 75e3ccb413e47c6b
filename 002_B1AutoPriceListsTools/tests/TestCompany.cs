/*
 * Builds one test company per instance: a new temp folder holding a SQLite file made from
 * company.sql plus the test's SQL, saved as the only connection of the application's connection
 * settings, with logging into Log.txt in that folder. Exec and Scalar open a new connection to
 * that file on each call. Dispose drops the saved setting and deletes the folder. Licence options
 * and settings are reset both on construction and in Dispose, and the assembly runs tests one at a
 * time because this state is shared by all tests.
 */
using System;
using System.IO;
using B1_AutoPriceLists_Tools;
using IXVINOR_ClassLib;
using IXVINOR_GeneralServiceSettings;
using Mono.Data.Sqlite;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

/// <summary>
/// A company of the DI stand-in made for one test (company.sql and the test's rows in a new
/// folder), saved as the only connection of the connection settings, with a log file beside it.
/// </summary>
public sealed class TestCompany : IDisposable
{
    /// <summary>
    /// A Guid in "N" format gives each instance its own folder under the temp path, so folders from
    /// other tests never collide.
    /// </summary>
    public readonly string Folder = Path.Combine(Path.GetTempPath(), "b1apl-" + Guid.NewGuid().ToString("N"));
    public readonly string Name;

    public TestCompany(string pSql = "", string pName = "TESTCO", string pServerType = "MSSQL")
    {
        Name = pName;
        Directory.CreateDirectory(Folder);
        Exec(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "company.sql")) + pSql);
        // The same value is written into DbPassword, Password and S_SERVEUR_Password below.
        string password = Objets.StrCrypt("", clsGeneralSetting.Key);
        // Server is the folder and CompanyDB the name, the same two values Exec and Scalar combine
        // into the database path.
        Objets.GlobalSaveSetting(B1AutoPriceLists_Tools.AppName, "ConfigConnexions", "ConnectionSettings",
            "<GeneralSetting LogFile=\"" + Path.Combine(Folder, "Log.txt") + "\" LogInFileLevel=\"6\"><DB name=\"" + pName + "\" Server=\"" + Folder + "\" CompanyDB=\"" + pName
            + "\" DbServerType=\"" + pServerType + "\" UserName=\"manager\" DbUserName=\"sa\" DbPassword=\"" + password + "\" Password=\"" + password + "\" S_SERVEUR_Password=\"" + password + "\" /></GeneralSetting>", null);
        B1AutoPriceLists_Tools.Settings(true);
        // Clearing the static logger keeps a logger made in an earlier test from carrying over.
        B1AutoPriceLists_Tools._Logger = null;
        LorriNo.LicenseLib.Options = "";
    }

    public string Log
    {
        // Gives an empty string until something writes the log, so Assert.Contains fails rather
        // than throwing.
        get { return File.Exists(Path.Combine(Folder, "Log.txt")) ? File.ReadAllText(Path.Combine(Folder, "Log.txt")) : ""; }
    }

    public void Exec(string pSql)
    {
        using (SqliteConnection cn = new SqliteConnection("Data Source=" + Path.Combine(Folder, Name + ".sqlite")))
        using (SqliteCommand cmd = cn.CreateCommand())
        {
            cn.Open();
            cmd.CommandText = pSql;
            cmd.ExecuteNonQuery();
        }
    }

    public object Scalar(string pSql)
    {
        using (SqliteConnection cn = new SqliteConnection("Data Source=" + Path.Combine(Folder, Name + ".sqlite")))
        using (SqliteCommand cmd = cn.CreateCommand())
        {
            cn.Open();
            cmd.CommandText = pSql;
            object value = cmd.ExecuteScalar();
            // DBNull becomes null, so a GROUP_CONCAT over no rows hands callers a null string.
            return value is DBNull ? null : value;
        }
    }

    public void Dispose()
    {
        LorriNo.LicenseLib.Options = "";
        Objets.GlobalDropSetting(B1AutoPriceLists_Tools.AppName, "ConfigConnexions", "ConnectionSettings", false, null);
        B1AutoPriceLists_Tools.Settings(true);
        try
        {
            // An IOException, such as a file still held open, leaves the folder behind instead of
            // failing the test.
            Directory.Delete(Folder, true);
        }
        catch (IOException)
        {
        }
    }
}
