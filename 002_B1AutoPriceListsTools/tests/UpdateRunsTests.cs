/*
 * Runs each price update of B1PriceLists against a TestCompany filled from Data, then checks the
 * rows it changed and the messages it logged. Each test sets LorriNo.LicenseLib.Options and the
 * settings for one kind of run, and calls the matching Do... method through Run. It reads the
 * result back with Lines, over the four document line tables, or Rows, over any query, and
 * compares the strings whole. A run returns false when a document, BoM or batch fails; that
 * failure is logged while the other rows are still updated. The last test shows each run needs its
 * licence option.
 */
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using B1_AutoPriceLists_Tools;
using Xunit;

public class UpdateRunsTests
{
    // Lists Base, Secours (in USD) and Cible; items A (flagged for update, last purchase 10 USD at a
    // date whose rate is 0.9 EUR), BB, P1, S1; production BoMs P1 (for 2: 4 A from Base, 2 BB from
    // Secours) and P2 (an unknown component), sales BoM S1 (2 A); open orders 1 (C1: A, BB) and
    // closed 2 (ZZ, unknown item), invoice 1 (3 A from batches 5 and L2), quotation 1, purchase orders
    // 1 (A) and 2 (7, unknown item); batches 5 and L2 of A, 9 of BB.
    private const string Data = @"
        INSERT INTO OADM (""CompnyName"", ""MainCurncy"", ""SysCurrncy"") VALUES ('Test', 'EUR', 'EUR');
        INSERT INTO OCRN VALUES ('EUR', 'Euro'), ('USD', 'Dollar');
        INSERT INTO ORTT VALUES ('2024-03-01', 'USD', 0.9);
        INSERT INTO OPLN VALUES (1, 'Base'), (2, 'Secours'), (3, 'Cible');
        ALTER TABLE OITM ADD COLUMN ""U_IXVINOR_B1APL_TOUPD"" NVARCHAR(1) DEFAULT 'N';
        ALTER TABLE OBTN ADD COLUMN ""U_Cout"" NUMERIC(19,6);
        ALTER TABLE OBTN ADD COLUMN ""U_Autre"" NUMERIC(19,6);
        INSERT INTO OITM (""ItemCode"", ""LastPurPrc"", ""LastPurCur"", ""LastPurDat"", ""LstEvlPric"", ""U_IXVINOR_B1APL_TOUPD"") VALUES
            ('A', 10, 'USD', '2024-03-01', 8, 'Y'), ('BB', 1, 'EUR', NULL, 1, 'N'), ('P1', 0, NULL, NULL, 0, 'N'), ('S1', 0, NULL, NULL, 0, 'N');
        INSERT INTO ITM1 SELECT ""ItemCode"", ""ListNum"", 0, CASE ""ListNum"" WHEN 2 THEN 'USD' ELSE 'EUR' END FROM OITM, OPLN;
        UPDATE ITM1 SET ""Price"" = CASE ""ItemCode"" || ""PriceList"" WHEN 'A1' THEN 5 WHEN 'A2' THEN 7 WHEN 'BB2' THEN 3 WHEN 'P11' THEN 26 ELSE 0 END;
        INSERT INTO OITT VALUES ('P1', 'P', 2, 3, 'N'), ('P2', 'P', 1, 3, 'N'), ('S1', 'S', 1, 2, 'N');
        INSERT INTO ITT1 VALUES ('P1', 0, 'A', 4, 0, 'EUR', 1), ('P1', 1, 'BB', 2, 0, 'EUR', 2), ('P2', 0, 'XX', 1, 0, 'EUR', 1), ('S1', 0, 'A', 2, 0, 'EUR', 1);
        INSERT INTO ORDR (""DocEntry"", ""DocNum"", ""CardCode"", ""DocStatus"") VALUES (1, 1, 'C1', 'O'), (2, 2, 'C22', 'C');
        INSERT INTO RDR1 (""DocEntry"", ""LineNum"", ""ItemCode"", ""Quantity"", ""PriceBefDi"", ""Currency"") VALUES (1, 0, 'A', 1, 1, 'EUR'), (1, 1, 'BB', 1, 1, 'EUR'), (2, 0, 'ZZ', 1, 1, 'EUR');
        INSERT INTO OINV (""DocEntry"", ""DocNum"", ""CardCode"") VALUES (1, 1, 'C1');
        INSERT INTO INV1 (""DocEntry"", ""LineNum"", ""ItemCode"", ""Quantity"", ""PriceBefDi"", ""Currency"") VALUES (1, 0, 'A', 3, 1, 'EUR');
        INSERT INTO IBT1 VALUES ('13', 1, 0, 'A', '5', 1), ('13', 1, 0, 'A', 'L2', 2);
        INSERT INTO OQUT (""DocEntry"", ""DocNum"", ""CardCode"") VALUES (1, 1, 'C1');
        INSERT INTO QUT1 (""DocEntry"", ""LineNum"", ""ItemCode"", ""Quantity"", ""PriceBefDi"", ""Currency"") VALUES (1, 0, 'A', 1, 1, 'EUR');
        INSERT INTO OPOR (""DocEntry"", ""DocNum"", ""CardCode"") VALUES (1, 1, 'F1'), (2, 2, 'F1');
        INSERT INTO POR1 (""DocEntry"", ""LineNum"", ""ItemCode"", ""Quantity"", ""PriceBefDi"", ""Currency"") VALUES (1, 0, 'A', 1, 1, 'EUR'), (2, 0, '7', 1, 1, 'EUR');
        INSERT INTO OBTN VALUES (1, 'A', 1, '5', 'M1', 'X', NULL, NULL), (2, 'A', 2, 'L2', 'M2', 'Y', 7, NULL), (3, 'BB', 3, '9', 'M3', 'Z', NULL, NULL);";

    /// <summary>
    /// Matches the signature of the Do... update methods, so each can be passed as a method group;
    /// the ref parameters must match exactly.
    /// </summary>
    private delegate bool UpdateRun(ref ToolStripStatusLabel pInfos, ref ToolStripProgressBar pProgressBar, ref object pMyApp);

    /// <summary>
    /// Gives the run a new status label, a new progress bar and a null application object, and
    /// returns the run's own result.
    /// </summary>
    private static bool Run(UpdateRun pRun)
    {
        ToolStripStatusLabel infos = new ToolStripStatusLabel();
        ToolStripProgressBar progressBar = new ToolStripProgressBar();
        object app = null;
        return pRun(ref infos, ref progressBar, ref app);
    }

    // The document lines, "<table> <DocEntry>.<LineNum>=<value>" in order, pValue an SQL expression.
    private static string Lines(TestCompany pCompany, string pValue)
    {
        // Each table contributes "<table> <DocEntry>.<LineNum>=<value>" rows, with IFNULL turning
        // a null value into '-'. The outer ORDER BY 1 sorts the text, so INV1 comes before POR1,
        // QUT1 and RDR1, and the rows are joined with single spaces.
        return (string) pCompany.Scalar("SELECT GROUP_CONCAT(x, ' ') FROM (" + string.Join(" UNION ALL ", new[] { "QUT1", "RDR1", "INV1", "POR1" }.Select(t => "SELECT '" + t + " ' || \"DocEntry\" || '.' || \"LineNum\" || '=' || IFNULL(" + pValue + ", '-') AS x FROM " + t)) + " ORDER BY 1)");
    }

    private static string Rows(TestCompany pCompany, string pSelect)
    {
        // pSelect must name its column x; with no row the result is null.
        return (string) pCompany.Scalar("SELECT GROUP_CONCAT(x, ' ') FROM (" + pSelect + ")");
    }

    [Fact]
    public void BasePricesOfTheTickedDocumentsComeFromAListAndItsFallbackOrFromTheQueryAndTheBatches()
    {
        using (TestCompany company = new TestCompany(Data))
        {
            // UPDATEDOCS alone allows the list-based base price update.
            LorriNo.LicenseLib.Options = "UPDATEDOCS";
            B1PriceLists settings = new B1PriceLists { DBName = company.Name, UpdateBasePriceOnDoc = true, UpdateOrders = true, UpdateInvoices = true, DocumentToUpdate = "docType='I'", BasePriceListDoc = "Base", UseBasePriceListDoc2 = true, BasePriceListDoc2 = "Secours" };

            // Order 2 holds the unknown item ZZ, so its update fails and the run returns false.
            Assert.False(Run(settings.DoBasePriceDocumentUpdate));
            // A takes 5 from Base, and BB, at 0 in Base, takes 3 from Secours. Quotations and
            // purchase orders are not ticked and stay null.
            Assert.Equal("INV1 1.0=5 POR1 1.0=- POR1 2.0=- QUT1 1.0=- RDR1 1.0=5 RDR1 1.1=3 RDR1 2.0=-", Lines(company, "\"GrossBuyPr\" + 0"));
            Assert.Contains("La mise à jour du document ORDR 2 à échouée : L'article ZZ est introuvable", company.Log);

            // Taking prices from batches also needs UPDATESNLOTS.
            LorriNo.LicenseLib.Options = "UPDATEDOCS UPDATESNLOTS";
            settings.BasePriceFromQuery = true;
            settings.BasePriceQuery = "SELECT $[ObjType] * 1000 + $[DocEntry] * 100 + $[LineNum] * 10 + LENGTH('$[ItemCode]') AS prix";
            // The precalculation runs first: batch 5 gets U_Cout 4, while L2 keeps the 7 from
            // Data.
            settings.BasePricePrecalcul = "UPDATE OBTN SET \"U_Cout\" = 4 WHERE \"DistNumber\" = '5'";
            settings.UpdateBasePriceDocsFromLots = true;
            settings.BasePriceZULots = "U_Cout";

            // The invoice line uses its batches instead of the query: 1 unit of batch 5 at 4 and 2
            // units of L2 at 7 give (4 + 14) / 3 = 6. With no failure the run returns true.
            Assert.True(Run(settings.DoBasePriceDocumentUpdate));
            Assert.Equal("INV1 1.0=6 POR1 1.0=- POR1 2.0=- QUT1 1.0=- RDR1 1.0=17101 RDR1 1.1=17112 RDR1 2.0=17202", Lines(company, "\"GrossBuyPr\" + 0"));
        }
    }

    [Fact]
    public void BoMCostPricesComeFromTheirComponentsAndComponentPricesFromTheirListsOrTheDisassembly()
    {
        using (TestCompany company = new TestCompany(Data))
        {
            LorriNo.LicenseLib.Options = "UPDATENOM";
            B1PriceLists settings = new B1PriceLists
            {
                DBName = company.Name, UpdateNomenclatureCostPrice = true, BasePriceNomenclautreComponents = "(Liste définie dans la nomenclature)", TargetPriceListNomenclatures = "Cible",
                UpdateNomenclatureVteCostPrice = true, BasePriceNomenclautreVteComponents = "(Dernier Prix d'achat)", TargetPriceListNomenclaturesVte = "(Liste définie dans la nomenclature)", UpdateNomenclatureVteConvertDPA = true,
                UpdateNomenclatureCompPrice = true, UpdateNomenclatureProdComp = true
            };

            // P2 names the unknown component XX, so its cost fails and the run returns false.
            Assert.False(Run(settings.DoNomenclaturesUpdatePrice));
            // P1: (4 x 5 + 2 x 3) / 2 into Cible; S1: 2 x 10 USD x 0.9 into its own list Secours.
            Assert.Equal("P1 3 13 S1 2 18", Rows(company, "SELECT \"ItemCode\" || ' ' || \"PriceList\" || ' ' || (\"Price\" + 0) AS x FROM ITM1 WHERE \"Price\" <> 0 AND \"ItemCode\" IN ('P1', 'S1') AND \"PriceList\" > 1 ORDER BY 1"));
            // P1 components take prices from the list named on their BoM line, currency included,
            // so BB comes from Secours in USD. Sales BoM S1 and the unknown XX keep 0.
            Assert.Equal("P1/A 5 EUR P1/BB 3 USD P2/XX 0 EUR S1/A 0 EUR", Rows(company, "SELECT \"Father\" || '/' || \"Code\" || ' ' || (\"Price\" + 0) || ' ' || \"Currency\" AS x FROM ITT1 ORDER BY 1"));
            Assert.Contains("La mise à jour du prix de revient de P2 à échouée : L'article XX est introuvable", company.Log);

            // P1 (26 in Base, so 52 for its quantity) shared out by the components' values 4 x 5 and 2 x 3.
            LorriNo.LicenseLib.Options = "UPDATENOM UPDATEDISASSEMBLYNOM";
            // A new settings object, so this time only the component price update runs.
            settings = new B1PriceLists
            {
                DBName = company.Name, UpdateNomenclatureCompPrice = true, UpdateNomenclatureProdComp = true, DisassemblyBoM_BasePrice = "Base",
                UpdateNomenclatureProdComp_CalculationMethod = B1PriceLists.en_UpdateNomenclatureProdComp_CalculationMethod.Disassembly, DisassemblyBoM_VentilationType = B1PriceLists.en_DisassemblyBoM_VentilationType.Value
            };

            Assert.False(Run(settings.DoNomenclaturesUpdatePrice));
            // A gets 52 x 20 / 26 = 40 for 4 units, so 10 each; BB gets 52 x 6 / 26 = 12 for 2
            // units, so 6, now in EUR.
            Assert.Equal("P1/A 10 EUR P1/BB 6 EUR P2/XX 0 EUR S1/A 0 EUR", Rows(company, "SELECT \"Father\" || '/' || \"Code\" || ' ' || (\"Price\" + 0) || ' ' || \"Currency\" AS x FROM ITT1 ORDER BY 1"));
        }
    }

    [Fact]
    public void UnitPricesOfTheOpenSalesAndPurchaseDocumentsComeFromAListOrFromAQuery()
    {
        using (TestCompany company = new TestCompany(Data))
        {
            LorriNo.LicenseLib.Options = "UPDATEUNITPRICE";
            B1PriceLists settings = new B1PriceLists
            {
                DBName = company.Name, UpdateUnitPriceOnDoc = true, UpdateUnitPriceOnSalesOrders = true, UnitPriceSalesDocumentToUpdate = "T1.\"CardCode\" LIKE 'C%'", UnitPriceListSalesDoc = "Base",
                UpdateUnitPriceOnPurchaseOrders = true, UnitPriceListPurDoc = "Secours"
            };

            // Purchase order 2 holds the unknown item 7 and fails, so the run returns false.
            Assert.False(Run(settings.DoUnitPriceDocumentUpdate));
            // Order 1 lines take Base prices, A 5 and BB 0, with no fallback. Closed order 2 keeps
            // 1 although C22 matches the filter. Purchase order 1 takes 7 USD from Secours, and
            // invoices and quotations are untouched.
            Assert.Equal("INV1 1.0=1 EUR POR1 1.0=7 USD POR1 2.0=1 EUR QUT1 1.0=1 EUR RDR1 1.0=5 EUR RDR1 1.1=0 EUR RDR1 2.0=1 EUR", Lines(company, "(\"PriceBefDi\" + 0) || ' ' || \"Currency\""));
            Assert.Contains("La mise à jour du document OPOR 2 à échouée : L'article 7 est introuvable", company.Log);

            settings.UnitPriceListSalesDocQueryMode = true;
            // For order 1, LENGTH('C1') x 100 + 1 x 10 + LineNum gives 210 and 211.
            settings.UnitPriceListSalesDocQuery = "SELECT LENGTH('$[CardCode]') * 100 + $[DocEntry] * 10 + $[LineNum] AS prix";
            settings.UnitPriceListPurDocQueryMode = true;
            // $[ItemCode] is not quoted: item 7 gives SELECT 7 * 2 = 14, but item A gives SELECT A
            // * 2, which SQLite rejects, so purchase order 1 keeps its 7 USD from the first run.
            settings.UnitPriceListPurDocQuery = "SELECT $[ItemCode] * 2 AS prix";

            Assert.False(Run(settings.DoUnitPriceDocumentUpdate));
            Assert.Equal("INV1 1.0=1 EUR POR1 1.0=7 USD POR1 2.0=14 EUR QUT1 1.0=1 EUR RDR1 1.0=210 EUR RDR1 1.1=211 EUR RDR1 2.0=1 EUR", Lines(company, "(\"PriceBefDi\" + 0) || ' ' || \"Currency\""));
            Assert.Contains("La mise à jour du document OPOR 1 à échouée : SQLite error", company.Log);
        }
    }

    [Fact]
    public void BatchUserFieldsOfTheFlaggedItemsComeFromTheirQueriesAfterThePrecalculation()
    {
        using (TestCompany company = new TestCompany(Data))
        {
            LorriNo.LicenseLib.Options = "UPDATESNLOTS";
            // The precalculation prefixes each LotNumber with P before the field queries run.
            B1PriceLists settings = new B1PriceLists { DBName = company.Name, UpdateZULots = true, Lots_Do_Precalcul = true, Lots_Precalcul = "UPDATE OBTN SET \"LotNumber\" = 'P' || \"LotNumber\"" };
            // For batch 5: 1 x 10 + LENGTH('A' + 'M1' + 'PX') = 15, where the P in PX shows the
            // query sees the precalculated lot.
            settings.AddZULots("U_Cout", "SELECT $[SysNumber] * 10 + LENGTH('$[ItemCode]$[MnfSerial]$[LotNumber]') AS prix");
            // DistNumber goes in unquoted, so batch 5 gives 5 and batch L2 fails.
            settings.AddZULots("U_Autre", "SELECT $[DistNumber] AS prix");

            Assert.False(Run(settings.DoZULotsUpdate));

            // Batch L2 fails on its second query and keeps both fields; batch 9 is not of a flagged item.
            Assert.Equal("5 15 5 L2 7 - 9 - -", Rows(company, "SELECT \"DistNumber\" || ' ' || IFNULL(\"U_Cout\" + 0, '-') || ' ' || IFNULL(\"U_Autre\" + 0, '-') AS x FROM OBTN ORDER BY \"AbsEntry\""));
            Assert.Contains("La mise à jour du lot L2 de l'article A à échouée : SQLite error", company.Log);
            // The failed batch counts as one error in the summary line.
            Assert.Contains("Mise à jour des numéros de lots/série sur " + company.Name + ". 1 erreur detectées", company.Log);
        }
    }

    [Fact]
    public void WithoutItsLicenceOptionEachRunRefusesAndChangesNothing()
    {
        using (TestCompany company = new TestCompany(Data))
        {
            // The TestCompany constructor leaves the options empty, so none of the four runs is
            // licensed.
            B1PriceLists settings = new B1PriceLists
            {
                DBName = company.Name, UpdateBasePriceOnDoc = true, UpdateOrders = true, BasePriceListDoc = "Base", UpdateNomenclatureCompPrice = true, UpdateNomenclatureProdComp = true,
                UpdateUnitPriceOnDoc = true, UpdateUnitPriceOnSalesOrders = true, UnitPriceListSalesDoc = "Base", UpdateZULots = true
            };
            settings.AddZULots("U_Cout", "SELECT 1 AS prix");
            string file = Path.Combine(company.Folder, company.Name + ".sqlite");
            // The raw bytes of the database file are kept to prove that no run wrote to it.
            byte[] before = File.ReadAllBytes(file);

            Assert.False(Run(settings.DoBasePriceDocumentUpdate));
            Assert.False(Run(settings.DoNomenclaturesUpdatePrice));
            Assert.False(Run(settings.DoUnitPriceDocumentUpdate));
            Assert.False(Run(settings.DoZULotsUpdate));
            // The disassembly method needs its own option besides UPDATENOM.
            LorriNo.LicenseLib.Options = "UPDATENOM";
            settings.UpdateNomenclatureProdComp_CalculationMethod = B1PriceLists.en_UpdateNomenclatureProdComp_CalculationMethod.Disassembly;
            Assert.False(Run(settings.DoNomenclaturesUpdatePrice));

            Assert.Equal(before, File.ReadAllBytes(file));
            // Four runs with no options plus the disassembly run with only UPDATENOM give five
            // refusal messages.
            Assert.Equal(5, Regex.Matches(company.Log, "Votre licence ne permet pas").Count);
        }
    }
}
