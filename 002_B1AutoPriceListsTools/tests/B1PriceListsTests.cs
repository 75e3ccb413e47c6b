/*
 * Tests the price-list settings class against a seeded test company, covering three areas: saved
 * instances, moving per-company registry settings into the company, and price updates driven by
 * SQL or by item user fields. Each test builds its own company through Company(), which seeds the
 * data, installs the add-on's user fields and flags items A and BB for update. Updates go through
 * Run(). Prices() reads every price line back as one string, so a single Assert.Equal checks them
 * all. The update tests set the shared licence option before running.
 */
using System.Data;
using System.Linq;
using System.Windows.Forms;
using B1_AutoPriceLists_Tools;
using IXVINOR_ClassLib;
using Xunit;

public class B1PriceListsTests
{
    // Two price lists, three items: A and B flagged for the SQL update, C not; each priced 1 EUR in
    // both lists; a user field U_PrixCalc holding the price that the ZU update copies.
    private const string Items = @"
        INSERT INTO OCRN VALUES ('EUR', 'Euro'), ('USD', 'Dollar');
        INSERT INTO OPLN VALUES (1, 'Base'), (2, 'Gros');
        ALTER TABLE OITM ADD COLUMN ""U_PrixCalc"" NUMERIC(19,6);
        INSERT INTO CUFD (""TableID"", ""FieldID"", ""AliasID"", ""Descr"", ""TypeID"", ""EditType"", ""SizeID"", ""EditSize"", ""NotNull"") VALUES ('OITM', 0, 'PrixCalc', 'Prix calculé', 'B', 'P', 16, 16, 'N');
        INSERT INTO OITM (""ItemCode"", ""ItemName"", ""U_PrixCalc"") VALUES ('A', 'Article A', 12.5), ('BB', 'Article B', 1), ('CCC', 'Article C', 7);
        INSERT INTO ITM1 SELECT ""ItemCode"", ""ListNum"", 1, 'EUR' FROM OITM, OPLN;";

    private static bool Run(B1PriceLists pSettings)
    {
        // The update takes its status label, progress bar and application object by reference; the
        // tests pass nulls, so it runs with no UI attached.
        ToolStripStatusLabel infos = null;
        ToolStripProgressBar progressBar = null;
        object app = null;
        return pSettings.DoPriceUpdate(ref infos, ref progressBar, ref app);
    }

    private static TestCompany Company()
    {
        TestCompany company = new TestCompany(Items);
        // The install check must pass first, because the next line writes U_IXVINOR_B1APL_TOUPD, a
        // field the seed data in Items does not create.
        Assert.True(B1AutoPriceLists_Tools.CheckInstall_UMD(company.Name));
        // Only CCC is left unflagged ('N'), so SQL-driven updates are expected to skip it.
        company.Exec("UPDATE OITM SET \"U_IXVINOR_B1APL_TOUPD\" = CASE WHEN \"ItemCode\" = 'CCC' THEN 'N' ELSE 'Y' END");
        return company;
    }

    [Fact]
    public void InstancesAreSavedCreatedFromTheStandardOneSwappedAndDeleted()
    {
        using (TestCompany company = Company())
        {
            // With nothing saved, CreateInstance returns -1. Once the standard instance (code 0)
            // is saved, it returns the new code 1, whose settings match the standard's.
            Assert.Equal(-1, B1PriceLists.CreateInstance(company.Name));
            B1PriceLists standard = new B1PriceLists { DBName = company.Name, UpdatePricesFromSQL = true, SQL_LoadItemComplement = "\"ItmsGrpCod\" = 100" };
            standard.AddPriceList_FromSQL("Base", "SELECT 2 AS prix, 'EUR' AS devise");
            standard.SaveToUDT();

            Assert.Equal(1, B1PriceLists.CreateInstance(company.Name));
            B1PriceLists second = B1PriceLists.LoadFromUDT(company.Name, 1, null);
            Assert.Equal(new object[] { true, "\"ItmsGrpCod\" = 100", 1, "Base", "SELECT 2 AS prix, 'EUR' AS devise" },
                new object[] { second.UpdatePricesFromSQL, second.SQL_LoadItemComplement, second.SQL_ListCount, second.SQL_ListName(0), second.SQL_Src(0) });
            second.UpdateZULots = true;
            second.AddZULots("U_PrixRevient", "SELECT 3 AS prix");
            second.SaveToUDT();

            // Swapping exchanges the two configurations. Code 0 then holds the ZU lot settings
            // that were added to instance 1, and code 1 no longer has UpdateZULots set.
            Assert.True(B1PriceLists.SetStandardInstance(company.Name, 1));
            Assert.Equal("U_PrixRevient", B1PriceLists.LoadFromUDT(company.Name, 0, null).Lots_ZUName(0));
            Assert.False(B1PriceLists.LoadFromUDT(company.Name, 1, null).UpdateZULots);
            DataTable instances = B1PriceLists.LoadInstances(company.Name);
            Assert.Equal(new[] { "0 Standard", "1 Instance 1" }, instances.Rows.Cast<DataRow>().Select(r => r["Code"] + " " + r["Name"]));

            // Deleting code 1 leaves only the standard row, and loading code 1 then returns null.
            B1PriceLists.LoadFromUDT(company.Name, 1, null).DeleteFromUDT();
            Assert.Null(B1PriceLists.LoadFromUDT(company.Name, 1, null));
            Assert.Single(B1PriceLists.LoadInstances(company.Name).Rows.Cast<DataRow>());
        }
    }

    [Fact]
    public void RegistrySettingsOfTheFormerVersionMoveToTheCompany()
    {
        using (TestCompany company = Company())
        {
            // The registry settings sit under a section named after the company database.
            string section = "ConfigSociété\\" + company.Name;
            foreach (string[] value in new[] { new[] { "UpdatePricesFromZU", "True" }, new[] { "ZU_ListCount", "1" }, new[] { "ZU_ListName0", "Gros" }, new[] { "ZU_Src0", "U_PrixCalc" }, new[] { "ZU_Devise0", "USD" }, new[] { "UpdateNomenclatureProdComp_CalculationMethod", "Disassembly" } })
            {
                Objets.GlobalSaveSetting(B1AutoPriceLists_Tools.AppName, section, value[0], value[1], null);
            }

            B1PriceLists former = B1PriceLists.LoadFromRegistry(company.Name);
            former.SaveToUDT();
            // Once the settings are saved as the company's code 0 instance, the company section
            // must drop out of the registry section list; a null list counts as empty.
            former.DeleteFromRegistry(false);

            B1PriceLists moved = B1PriceLists.LoadFromUDT(company.Name, 0, null);
            Assert.Equal(new object[] { true, "Gros", "U_PrixCalc", "USD", B1PriceLists.en_UpdateNomenclatureProdComp_CalculationMethod.Disassembly },
                new object[] { moved.UpdatePricesFromZU, moved[0], moved.ZU_Src(0), moved.ZU_Devise(0), moved.UpdateNomenclatureProdComp_CalculationMethod });
            Assert.DoesNotContain(company.Name, Objets.GlobalGetSettingsList(B1AutoPriceLists_Tools.AppName, "ConfigSociété", null) ?? new string[0]);
        }
    }

    [Fact]
    public void PricesFromSqlGoToTheFlaggedItemsWhoseFlagIsCleared()
    {
        using (TestCompany company = Company())
        {
            // Without this option the update returns false and changes nothing, as the last test
            // shows.
            LorriNo.LicenseLib.Options = "UPDATELIST";
            B1PriceLists settings = new B1PriceLists { DBName = company.Name, UpdatePricesFromSQL = true };
            // $[ItemCode] is replaced per item, so LENGTH('A') * 10 gives 10 and LENGTH('BB') * 10
            // gives 20.
            settings.AddPriceList_FromSQL("Gros", "SELECT LENGTH('$[ItemCode]') * 10 AS prix, 'USD' AS devise");

            Assert.True(Run(settings));

            // Each item shows list 1 (Base), then list 2 (Gros). A and BB get their USD price in
            // Gros and their flag cleared to N. The unflagged CCC keeps 1 EUR in both lists.
            Assert.Equal("A 1 EUR N|A 10 USD N|BB 1 EUR N|BB 20 USD N|CCC 1 EUR N|CCC 1 EUR N", Prices(company));
        }
    }

    [Fact]
    public void APriceListMissingFromTheCompanyStopsTheRun()
    {
        using (TestCompany company = Company())
        {
            LorriNo.LicenseLib.Options = "UPDATELIST";
            B1PriceLists settings = new B1PriceLists { DBName = company.Name, UpdatePricesFromSQL = true };
            settings.AddPriceList_FromSQL("Inconnue", "SELECT 5 AS prix, 'EUR' AS devise");

            Assert.False(Run(settings));

            Assert.Contains("La liste de prix Inconnue est introuvable", company.Log);
            // No price moved from the seeded 1, so an unknown list name fails the run without
            // writing anything.
            Assert.Equal(0L, company.Scalar("SELECT COUNT(*) FROM ITM1 WHERE \"Price\" <> 1"));
        }
    }

    [Fact]
    public void PricesFromItemUserFieldsGoToTheItemsWhosePriceDiffers()
    {
        using (TestCompany company = Company())
        {
            LorriNo.LicenseLib.Options = "UPDATELIST";
            B1PriceLists settings = new B1PriceLists { DBName = company.Name, UpdatePricesFromZU = true };
            settings.AddPriceList_FromZU("Base", "U_PrixCalc", "USD");

            Assert.True(Run(settings));

            // Base takes U_PrixCalc in USD for every item, including the unflagged CCC at 7 USD,
            // and all flags stay as they were. BB's price stays 1, but its currency still changes
            // to USD.
            Assert.Equal("A 12.5 USD Y|A 1 EUR Y|BB 1 USD Y|BB 1 EUR Y|CCC 7 USD N|CCC 1 EUR N", Prices(company));
        }
    }

    [Fact]
    public void WithoutTheLicenceOptionNothingChanges()
    {
        using (TestCompany company = Company())
        {
            B1PriceLists settings = new B1PriceLists { DBName = company.Name, UpdatePricesFromSQL = true };
            settings.AddPriceList_FromSQL("Gros", "SELECT 10 AS prix, 'USD' AS devise");

            // The update still returns false and logs the licence message; this test sets no
            // licence option itself.
            Assert.False(Run(settings));

            Assert.Equal(0L, company.Scalar("SELECT COUNT(*) FROM ITM1 WHERE \"Price\" <> 1"));
            Assert.Contains("Votre licence ne permet pas", company.Log);
        }
    }

    // Each item's price lines, list by list: item, price, currency, flag.
    private static string Prices(TestCompany pCompany)
    {
        // Rows are ordered by item code, then list number, and each reads like "A 12.5 USD Y"
        // (item, price, currency, flag).
        return (string) pCompany.Scalar("SELECT GROUP_CONCAT(x, '|') FROM (SELECT T0.\"ItemCode\" || ' ' || (T1.\"Price\" + 0) || ' ' || T1.\"Currency\" || ' ' || T0.\"U_IXVINOR_B1APL_TOUPD\" AS x FROM OITM T0 JOIN ITM1 T1 ON T1.\"ItemCode\" = T0.\"ItemCode\" ORDER BY T0.\"ItemCode\", T1.\"PriceList\")");
    }
}
