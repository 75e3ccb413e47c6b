namespace B1_AutoPriceLists_Tools
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Runtime.InteropServices;
    using System.Windows.Forms;
    using IXVINOR_GeneralServiceSettings;
    using Microsoft.VisualBasic.CompilerServices;

    /// <summary>
    /// The update runs other than the price lists one: base prices and unit prices of documents,
    /// bill of materials prices and batch user fields. Each one works as DoPriceUpdate does: the
    /// licence option first, a log line per row, a failed row counted and the next ones still run,
    /// true only when no row failed.
    /// </summary>
    public partial class B1PriceLists
    {
        // The pseudo lists that the price list combos offer (FrmMaster.LoadDBValues).
        private const string LastPurchasePrice = "(Dernier Prix d'achat)";
        private const string LastEvaluatedPrice = "(Dernier Prix déterminé)";
        private const string BoMPriceList = "(Liste définie dans la nomenclature)";

        /// <summary>
        /// Sets the base price for the gross profit of the item lines of the ticked sales documents
        /// selected by DocumentToUpdate, then updates each document.
        /// </summary>
        public bool DoBasePriceDocumentUpdate([Optional][DefaultParameterValue(null)] ref ToolStripStatusLabel pInfos, [Optional][DefaultParameterValue(null)] ref ToolStripProgressBar pProgressBar, [Optional][DefaultParameterValue(null)] ref object pMyApp)
        {
            // The batch costs are a part of the batch numbers option, as the checkbox of the tab is.
            string[] options = this.UpdateBasePriceDocsFromLots ? new[] { "UPDATEDOCS", "UPDATESNLOTS" } : new[] { "UPDATEDOCS" };
            return this.DoUpdate("Mise à jour des prix de base dans les documents", "DoBasePriceDocumentUpdate", this.UpdateBasePriceOnDoc, options, pInfos, pProgressBar, pMyApp, run =>
            {
                const string prefix = "Prix de base : ";
                int list = 0, list2 = 0;
                if (!this.BasePriceFromQuery && (!this.FindPriceList(run, prefix, this.BasePriceListDoc, out list) || (this.UseBasePriceListDoc2 && !this.FindPriceList(run, prefix, this.BasePriceListDoc2, out list2))))
                {
                    return false;
                }
                // The pre-calculation has no switch of its own: it runs when it is written.
                if (this.BasePricePrecalcul.Trim() != "")
                {
                    this.Precalcul(run, prefix, this.BasePricePrecalcul);
                }
                foreach (var kind in new (bool Update, SAPbobsCOM.BoObjectTypes Type, string Table)[] {
                    (this.UpdateQuotation, SAPbobsCOM.BoObjectTypes.oQuotations, "OQUT"), (this.UpdateOrders, SAPbobsCOM.BoObjectTypes.oOrders, "ORDR"),
                    (this.UpdateDeliveries, SAPbobsCOM.BoObjectTypes.oDeliveryNotes, "ODLN"), (this.UpdateReturns, SAPbobsCOM.BoObjectTypes.oReturns, "ORDN"),
                    (this.UpdateInvoices, SAPbobsCOM.BoObjectTypes.oInvoices, "OINV"), (this.UpdateCreditNotes, SAPbobsCOM.BoObjectTypes.oCreditNotes, "ORIN") })
                {
                    if (!kind.Update)
                    {
                        continue;
                    }
                    this.UpdateDocuments(run, prefix, kind.Type, kind.Table, this.DocumentToUpdate, false, document =>
                    {
                        SAPbobsCOM.Document_Lines line = document.Lines;
                        string currency;
                        double price;
                        // Lines with batches take their cost from the batches; the others, the query
                        // or the lists. The price is written as it is given, in its own currency.
                        if (!(this.UpdateBasePriceDocsFromLots && this.BatchCost(run, line, out price)))
                        {
                            if (this.BasePriceFromQuery)
                            {
                                if (!this.QueryPrice(run, prefix, this.BasePriceQuery.Replace("$[ItemCode]", IXVINOR_ClassLib.Objets.StrClean(line.ItemCode, false)).Replace("$[ObjType]", ((int) kind.Type).ToString()).Replace("$[DocEntry]", document.DocEntry.ToString()).Replace("$[LineNum]", line.LineNum.ToString()), out price))
                                {
                                    return;
                                }
                            }
                            else
                            {
                                price = this.ItemPrice(run, line.ItemCode, list, false, out currency);
                                if ((price == 0) && this.UseBasePriceListDoc2)
                                {
                                    price = this.ItemPrice(run, line.ItemCode, list2, false, out currency);
                                }
                            }
                        }
                        line.GrossBuyPrice = price;
                    });
                }
                return true;
            });
        }

        /// <summary>
        /// Updates the bills of materials: the cost price of the parents of production and of sales
        /// BoMs from their components, then the prices of the components of the ticked BoM types.
        /// </summary>
        public bool DoNomenclaturesUpdatePrice([Optional][DefaultParameterValue(null)] ref ToolStripStatusLabel pInfos, [Optional][DefaultParameterValue(null)] ref ToolStripProgressBar pProgressBar, [Optional][DefaultParameterValue(null)] ref object pMyApp)
        {
            bool disassembly = this.UpdateNomenclatureCompPrice && this.UpdateNomenclatureProdComp && (this.UpdateNomenclatureProdComp_CalculationMethod == en_UpdateNomenclatureProdComp_CalculationMethod.Disassembly);
            string[] options = disassembly ? new[] { "UPDATENOM", "UPDATEDISASSEMBLYNOM" } : new[] { "UPDATENOM" };
            return this.DoUpdate("Mise à jour des prix des nomenclatures", "DoNomenclaturesUpdatePrice", this.UpdateNomenclatureCostPrice | this.UpdateNomenclatureVteCostPrice | this.UpdateNomenclatureCompPrice, options, pInfos, pProgressBar, pMyApp, run =>
                (!this.UpdateNomenclatureCostPrice || this.UpdateBoMCostPrices(run, "P", this.BasePriceNomenclautreComponents, this.TargetPriceListNomenclatures, this.UpdateNomenclatureConvertDPA))
                && (!this.UpdateNomenclatureVteCostPrice || this.UpdateBoMCostPrices(run, "S", this.BasePriceNomenclautreVteComponents, this.TargetPriceListNomenclaturesVte, this.UpdateNomenclatureVteConvertDPA))
                && (!this.UpdateNomenclatureCompPrice || this.UpdateBoMComponentPrices(run, disassembly)));
        }

        /// <summary>
        /// Sets the unit prices of the lines of the ticked open sales and purchase documents, from a
        /// price list or from a query.
        /// </summary>
        public bool DoUnitPriceDocumentUpdate([Optional][DefaultParameterValue(null)] ref ToolStripStatusLabel pInfos, [Optional][DefaultParameterValue(null)] ref ToolStripProgressBar pProgressBar, [Optional][DefaultParameterValue(null)] ref object pMyApp)
        {
            return this.DoUpdate("Mise à jour des prix unitaires dans les documents", "DoUnitPriceDocumentUpdate", this.UpdateUnitPriceOnDoc, new[] { "UPDATEUNITPRICE" }, pInfos, pProgressBar, pMyApp, run =>
            {
                const string prefix = "Prix unitaires : ";
                bool sales = this.UpdateUnitPriceOnSalesQuotations | this.UpdateUnitPriceOnSalesOrders;
                bool purchase = this.UpdateUnitPriceOnPurchaseQuotations | this.UpdateUnitPriceOnPurchaseOrders;
                int salesList = 0, purchaseList = 0;
                if ((sales && !this.UnitPriceListSalesDocQueryMode && !this.FindPriceList(run, prefix, this.UnitPriceListSalesDoc, out salesList))
                    || (purchase && !this.UnitPriceListPurDocQueryMode && !this.FindPriceList(run, prefix, this.UnitPriceListPurDoc, out purchaseList)))
                {
                    return false;
                }
                foreach (var kind in new (bool Update, SAPbobsCOM.BoObjectTypes Type, string Table, bool Sales)[] {
                    (this.UpdateUnitPriceOnSalesQuotations, SAPbobsCOM.BoObjectTypes.oQuotations, "OQUT", true), (this.UpdateUnitPriceOnSalesOrders, SAPbobsCOM.BoObjectTypes.oOrders, "ORDR", true),
                    (this.UpdateUnitPriceOnPurchaseQuotations, SAPbobsCOM.BoObjectTypes.oPurchaseQuotations, "OPQT", false), (this.UpdateUnitPriceOnPurchaseOrders, SAPbobsCOM.BoObjectTypes.oPurchaseOrders, "OPOR", false) })
                {
                    if (!kind.Update)
                    {
                        continue;
                    }
                    bool queryMode = kind.Sales ? this.UnitPriceListSalesDocQueryMode : this.UnitPriceListPurDocQueryMode;
                    string query = kind.Sales ? this.UnitPriceListSalesDocQuery : this.UnitPriceListPurDocQuery;
                    int list = kind.Sales ? salesList : purchaseList;
                    this.UpdateDocuments(run, prefix, kind.Type, kind.Table, kind.Sales ? this.UnitPriceSalesDocumentToUpdate : this.UnitPricePurchaseDocumentToUpdate, true, document =>
                    {
                        SAPbobsCOM.Document_Lines line = document.Lines;
                        string currency = "";
                        double price;
                        // The query gives the price in the line's currency; a list, in its own one,
                        // which the line then takes.
                        if (queryMode)
                        {
                            if (!this.QueryPrice(run, prefix, query.Replace("$[ItemCode]", IXVINOR_ClassLib.Objets.StrClean(line.ItemCode, false)).Replace("$[CardCode]", IXVINOR_ClassLib.Objets.StrClean(document.CardCode, false)).Replace("$[DocEntry]", document.DocEntry.ToString()).Replace("$[LineNum]", line.LineNum.ToString()), out price))
                            {
                                return;
                            }
                        }
                        else
                        {
                            price = this.ItemPrice(run, line.ItemCode, list, false, out currency);
                        }
                        line.UnitPrice = price;
                        if (currency != "")
                        {
                            line.Currency = currency;
                        }
                    });
                }
                return true;
            });
        }

        /// <summary>
        /// Fills the batch user fields of the items flagged for update, each from its query.
        /// </summary>
        public bool DoZULotsUpdate([Optional][DefaultParameterValue(null)] ref ToolStripStatusLabel pInfos, [Optional][DefaultParameterValue(null)] ref ToolStripProgressBar pProgressBar, [Optional][DefaultParameterValue(null)] ref object pMyApp)
        {
            return this.DoUpdate("Mise à jour des numéros de lots/série", "DoZULotsUpdate", this.UpdateZULots, new[] { "UPDATESNLOTS" }, pInfos, pProgressBar, pMyApp, run =>
            {
                const string prefix = "Lots : ";
                if (this.Lots_Do_Precalcul)
                {
                    this.Precalcul(run, prefix, this.Lots_Precalcul);
                }
                run.Log(prefix + "Selection des numéros de lots à mettre à jour", clsGeneralSetting.Logger.En_LogDetail.Minimal);
                // The items are those flagged as for the update by query (the tab's tooltip says so);
                // their flag is left for that update, which clears it. The fields offered are those
                // of the batches (OBTN), so the batches are the rows updated.
                SAPbobsCOM.Recordset rows = (SAPbobsCOM.Recordset) run.Manager.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset);
                rows.DoQuery("Select T0.\"AbsEntry\", T0.\"ItemCode\", T0.\"SysNumber\", T0.\"DistNumber\", T0.\"MnfSerial\", T0.\"LotNumber\" from OBTN T0 inner join OITM T1 on T1.\"ItemCode\"=T0.\"ItemCode\" where T1.\"U_IXVINOR_B1APL_TOUPD\"='Y' order by T0.\"AbsEntry\"");
                SAPbobsCOM.BatchNumberDetailsService service = (SAPbobsCOM.BatchNumberDetailsService) run.Company.GetCompanyService().GetBusinessService(SAPbobsCOM.ServiceTypes.BatchNumberDetailsService);
                SAPbobsCOM.BatchNumberDetailParams key = (SAPbobsCOM.BatchNumberDetailParams) service.GetDataInterface(SAPbobsCOM.BatchNumberDetailsServiceDataInterfaces.bndsBatchNumberDetailParams);
                this.ForEachRow(run, rows, prefix, "Lots", () => "du lot " + rows.Fields.Item(3).Value + " de l'article " + rows.Fields.Item(1).Value, () =>
                {
                    key.DocEntry = Conversions.ToInteger(rows.Fields.Item(0).Value);
                    SAPbobsCOM.BatchNumberDetail batch = service.Get(key);
                    for (int row = 0; row < this.Lots_ZUCount; row++)
                    {
                        double price;
                        string sql = this.Lots_Src(row).Replace("$[ItemCode]", IXVINOR_ClassLib.Objets.StrClean(Conversions.ToString(rows.Fields.Item(1).Value), false)).Replace("$[SysNumber]", Conversions.ToString(rows.Fields.Item(2).Value));
                        sql = sql.Replace("$[DistNumber]", IXVINOR_ClassLib.Objets.StrClean(Conversions.ToString(rows.Fields.Item(3).Value), false)).Replace("$[MnfSerial]", IXVINOR_ClassLib.Objets.StrClean(Conversions.ToString(rows.Fields.Item(4).Value), false)).Replace("$[LotNumber]", IXVINOR_ClassLib.Objets.StrClean(Conversions.ToString(rows.Fields.Item(5).Value), false));
                        if (this.QueryPrice(run, prefix, sql, out price))
                        {
                            batch.UserFields.Item(this.Lots_ZUName(row)).Value = price;
                        }
                    }
                    service.Update(batch);
                    return null;
                });
                return true;
            });
        }

        // What a run shares with its steps: the company and its DI objects, where it shows its
        // progress, and the count of failed rows.
        private sealed class UpdateRun
        {
            public B1PriceLists Owner;
            public SAPbobsCOM.Company Company;
            public LorriNo.SBOTools.DI.BusinessObjectManager Manager;
            public SAPbobsCOM.Recordset Lookup;
            public SAPbobsCOM.Items Item;
            public SAPbobsCOM.SBObob Bridge;
            public ToolStripStatusLabel Infos;
            public ToolStripProgressBar ProgressBar;
            public object MyApp;
            public int ErrorCount;
            private readonly Dictionary<string, Dictionary<string, object[]>> tables = new Dictionary<string, Dictionary<string, object[]>>();

            // The row of pSql's result whose first pKeyCount columns are pKey (joined by tabs), or
            // null. pSql takes no values: its rows are read once a run, through Lookup.
            public object[] Row(string pSql, int pKeyCount, string pKey)
            {
                Dictionary<string, object[]> rows;
                if (!this.tables.TryGetValue(pSql, out rows))
                {
                    rows = new Dictionary<string, object[]>();
                    for (this.Lookup.DoQuery(pSql); !this.Lookup.EoF; this.Lookup.MoveNext())
                    {
                        object[] row = new object[this.Lookup.Fields.Count];
                        for (int column = 0; column < row.Length; column++)
                        {
                            row[column] = this.Lookup.Fields.Item(column).Value;
                        }
                        rows[string.Join("\t", row.Take(pKeyCount))] = row;
                    }
                    this.tables[pSql] = rows;
                }
                object[] found;
                return rows.TryGetValue(pKey, out found) ? found : null;
            }

            public void Log(string pMessage, clsGeneralSetting.Logger.En_LogDetail pLevel)
            {
                this.Owner.addlogs(pMessage, pLevel, this.Infos, this.MyApp);
            }

            public void Detail(string pMessage)
            {
                this.Owner.addlogs(pMessage, clsGeneralSetting.Logger.En_LogDetail.Details, null, null);
            }

            // The bar spans pMaximum rows, advanced only while below it; doEvents is called late-bound.
            public void Progress(int pMaximum = -1)
            {
                if (this.ProgressBar == null)
                {
                    return;
                }
                if (pMaximum >= 0)
                {
                    this.ProgressBar.Maximum = pMaximum;
                    this.ProgressBar.Minimum = 0;
                    this.ProgressBar.Value = 0;
                }
                else if (this.ProgressBar.Maximum > this.ProgressBar.Value)
                {
                    this.ProgressBar.Value = this.ProgressBar.Value + 1;
                }
                if (this.MyApp != null)
                {
                    NewLateBinding.LateCall(this.MyApp, null, "doEvents", new object[0], null, null, null, true);
                }
            }
        }

        // The frame of a run: connection, licence options, pWork, summary. A run not enabled does
        // nothing and returns true; a refused licence option is logged as critical and changes nothing.
        private bool DoUpdate(string pRun, string pMethod, bool pEnabled, string[] pOptions, ToolStripStatusLabel pInfos, ToolStripProgressBar pProgressBar, object pMyApp, Func<UpdateRun, bool> pWork)
        {
            UpdateRun run = new UpdateRun { Owner = this, Infos = pInfos, ProgressBar = pProgressBar, MyApp = pMyApp };
            try
            {
                run.Company = B1AutoPriceLists_Tools.GetConnection(this.DBName, null);
                LorriNo.SBOTools.SBOcomp = run.Company;
                SAPbobsCOM.Company refCompany = null;
                run.Manager = new LorriNo.SBOTools.DI.BusinessObjectManager(ref refCompany);
                try
                {
                    if (!pEnabled)
                    {
                        return true;
                    }
                    foreach (string option in pOptions)
                    {
                        if (!LorriNo.LicenseLib.Options.ToUpper().Contains(option))
                        {
                            run.Log(pRun + " : Votre licence ne permet pas d'exécuter cette mise à jour", clsGeneralSetting.Logger.En_LogDetail.Critical);
                            return false;
                        }
                    }
                    run.Lookup = (SAPbobsCOM.Recordset) run.Manager.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset);
                    run.Item = (SAPbobsCOM.Items) run.Manager.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oItems);
                    run.Bridge = (SAPbobsCOM.SBObob) run.Manager.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoBridge);
                    if (!pWork(run))
                    {
                        return false;
                    }
                }
                finally
                {
                    run.Manager.Dispose();
                }
                run.Log(pRun + " sur " + this.DBName + ". " + run.ErrorCount.ToString() + " erreur detectées", clsGeneralSetting.Logger.En_LogDetail.Information);
            }
            catch (Exception ex)
            {
                run.Log("Exception sur " + pMethod + " : " + ex.Message + " (" + ex.Source + ")\r\n" + ex.StackTrace, clsGeneralSetting.Logger.En_LogDetail.Errors);
                return false;
            }
            return run.ErrorCount == 0;
        }

        // Updates each row of pRows through pUpdate, which returns null when done or the DI API's
        // refusal; a refusal or an exception is logged as a warning and counted, and the next rows go on.
        private void ForEachRow(UpdateRun pRun, SAPbobsCOM.Recordset pRows, string pPrefix, string pWhat, Func<string> pRowName, Func<string> pUpdate)
        {
            pRun.Log(pPrefix + pWhat + " à mettre à jour : " + pRows.RecordCount.ToString(), clsGeneralSetting.Logger.En_LogDetail.Minimal);
            pRun.Progress(pRows.RecordCount);
            bool any = !pRows.EoF;
            while (!pRows.EoF)
            {
                string row = pRowName();
                try
                {
                    string refusal = pUpdate();
                    if (refusal == null)
                    {
                        pRun.Log(pPrefix + "La mise à jour " + row + " effectuée ", clsGeneralSetting.Logger.En_LogDetail.Minimal);
                    }
                    else
                    {
                        pRun.Log(pPrefix + "La mise à jour " + row + " à échouée : " + refusal, clsGeneralSetting.Logger.En_LogDetail.Warnings);
                        pRun.ErrorCount++;
                    }
                }
                catch (Exception ex)
                {
                    pRun.Log(pPrefix + "La mise à jour " + row + " à échouée : " + ex.Message + ex.StackTrace, clsGeneralSetting.Logger.En_LogDetail.Warnings);
                    pRun.ErrorCount++;
                }
                pRun.Progress();
                pRows.MoveNext();
            }
            pRun.Log(pPrefix + pWhat + " : " + (any ? "mise à jour effectuée sur " + this.DBName + "." : "pas de MAJ sur " + this.DBName), clsGeneralSetting.Logger.En_LogDetail.Information);
        }

        // Sets, through pSetLine, each item line of the documents of a kind that pFilter selects
        // (completing "SELECT ... FROM O*** T1 WHERE"), the open ones only when pOpenOnly, then
        // updates each document.
        private void UpdateDocuments(UpdateRun pRun, string pPrefix, SAPbobsCOM.BoObjectTypes pType, string pTable, string pFilter, bool pOpenOnly, Action<SAPbobsCOM.Documents> pSetLine)
        {
            SAPbobsCOM.Recordset rows = (SAPbobsCOM.Recordset) pRun.Manager.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset);
            SAPbobsCOM.Documents document = (SAPbobsCOM.Documents) pRun.Manager.GetBusinessObject(pType);
            string where = pOpenOnly ? "T1.\"DocStatus\"='O'" : "";
            if (pFilter.Trim() != "")
            {
                where += (where == "" ? "" : " and ") + "(" + pFilter + ")";
            }
            string sql = "Select T1.\"DocEntry\" from " + pTable + " T1" + (where == "" ? "" : " where " + where);
            pRun.Detail(pPrefix + sql);
            rows.DoQuery(sql);
            this.ForEachRow(pRun, rows, pPrefix, "Documents " + pTable, () => "du document " + pTable + " " + rows.Fields.Item(0).Value, () =>
            {
                if (!document.GetByKey(rows.Fields.Item(0).Value))
                {
                    return pRun.Company.GetLastErrorDescription() + " (oDocument.GetByKey())";
                }
                for (int line = 0; line < document.Lines.Count; line++)
                {
                    document.Lines.SetCurrentLine(line);
                    if (document.Lines.ItemCode != "")
                    {
                        pSetLine(document);
                    }
                }
                return (document.Update() != 0) ? pRun.Company.GetLastErrorDescription() + " (oDocument.Update())" : null;
            });
        }

        // Sets the cost price of the parents of the BoMs of a type: the sum of each component's
        // quantity times its price from pSource (a list, the component's list in the BoM, or a
        // pseudo list), for one unit of the BoM's quantity, into pTarget (or the BoM's list). The
        // currency of the parent's price is left as it is.
        private bool UpdateBoMCostPrices(UpdateRun pRun, string pTreeType, string pSource, string pTarget, bool pConvertDPA)
        {
            const string prefix = "Nomenclatures : ";
            int source, target;
            if (!this.FindPriceList(pRun, prefix, pSource, out source) || !this.FindPriceList(pRun, prefix, pTarget, out target))
            {
                return false;
            }
            SAPbobsCOM.ProductTrees tree = (SAPbobsCOM.ProductTrees) pRun.Manager.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oProductTrees);
            SAPbobsCOM.Recordset rows = (SAPbobsCOM.Recordset) pRun.Manager.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset);
            rows.DoQuery("Select \"Code\" from OITT where \"TreeType\"='" + pTreeType + "' order by \"Code\"");
            this.ForEachRow(pRun, rows, prefix, "Prix de revient des nomenclatures " + pTreeType, () => "du prix de revient de " + rows.Fields.Item(0).Value, () =>
            {
                if (!tree.GetByKey(rows.Fields.Item(0).Value))
                {
                    return pRun.Company.GetLastErrorDescription() + " (oProductTree.GetByKey())";
                }
                double cost = 0;
                string currency;
                for (int line = 0; line < tree.Items.Count; line++)
                {
                    tree.Items.SetCurrentLine(line);
                    cost += tree.Items.Quantity * this.ItemPrice(pRun, tree.Items.ItemCode, (source == 0) ? tree.Items.PriceList : source, pConvertDPA, out currency);
                }
                return this.SetItemPrice(pRun, tree.TreeCode, (target == 0) ? tree.PriceList : target, cost / tree.Quantity);
            });
            return true;
        }

        // Refreshes the component prices of the BoMs of the ticked types from their linked lists
        // (a component without one is left as it is). With the disassembly method, a production
        // BoM's value (its parent's price from DisassemblyBoM_BasePrice, times the BoM's quantity) is
        // shared out over its components by quantity or by value (quantity times the price in the
        // linked list); each component gets its share per unit, in the currency of that price.
        private bool UpdateBoMComponentPrices(UpdateRun pRun, bool pDisassembly)
        {
            const string prefix = "Nomenclatures : ";
            int basePrice = 0;
            if (pDisassembly && !this.FindPriceList(pRun, prefix, this.DisassemblyBoM_BasePrice, out basePrice))
            {
                return false;
            }
            List<string> types = new List<string>();
            foreach (var type in new (bool Update, string Code)[] { (this.UpdateNomenclatureAssComp, "'A'"), (this.UpdateNomenclatureModelComp, "'T'"), (this.UpdateNomenclatureVentesComp, "'S'"), (this.UpdateNomenclatureProdComp, "'P'") })
            {
                if (type.Update)
                {
                    types.Add(type.Code);
                }
            }
            if (types.Count == 0)
            {
                return true;
            }
            SAPbobsCOM.ProductTrees tree = (SAPbobsCOM.ProductTrees) pRun.Manager.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oProductTrees);
            SAPbobsCOM.Recordset rows = (SAPbobsCOM.Recordset) pRun.Manager.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset);
            rows.DoQuery("Select \"Code\" from OITT where \"TreeType\" in (" + string.Join(",", types) + ") order by \"Code\"");
            this.ForEachRow(pRun, rows, prefix, "Prix des composants des nomenclatures", () => "des composants de " + rows.Fields.Item(0).Value, () =>
            {
                if (!tree.GetByKey(rows.Fields.Item(0).Value))
                {
                    return pRun.Company.GetLastErrorDescription() + " (oProductTree.GetByKey())";
                }
                string currency;
                if (pDisassembly && (tree.TreeType == SAPbobsCOM.BoItemTreeTypes.iProductionTree))
                {
                    double value = this.ItemPrice(pRun, tree.TreeCode, (basePrice == 0) ? tree.PriceList : basePrice, false, out currency) * tree.Quantity;
                    double[] unitWeights = new double[tree.Items.Count];
                    double total = 0;
                    for (int line = 0; line < tree.Items.Count; line++)
                    {
                        tree.Items.SetCurrentLine(line);
                        string componentCurrency;
                        unitWeights[line] = (this.DisassemblyBoM_VentilationType == en_DisassemblyBoM_VentilationType.Value) ? this.ItemPrice(pRun, tree.Items.ItemCode, tree.Items.PriceList, false, out componentCurrency) : 1;
                        total += tree.Items.Quantity * unitWeights[line];
                    }
                    if (total == 0)
                    {
                        throw new Exception("Ventilation impossible : les composants ont un total nul (" + en_DisassemblyBoM_VentilationType_ToString(this.DisassemblyBoM_VentilationType) + ")");
                    }
                    for (int line = 0; line < tree.Items.Count; line++)
                    {
                        tree.Items.SetCurrentLine(line);
                        tree.Items.Price = value * unitWeights[line] / total;
                        if (currency != "")
                        {
                            tree.Items.Currency = currency;
                        }
                    }
                }
                else
                {
                    for (int line = 0; line < tree.Items.Count; line++)
                    {
                        tree.Items.SetCurrentLine(line);
                        if (tree.Items.PriceList > 0)
                        {
                            tree.Items.Price = this.ItemPrice(pRun, tree.Items.ItemCode, tree.Items.PriceList, false, out currency);
                            if (currency != "")
                            {
                                tree.Items.Currency = currency;
                            }
                        }
                    }
                }
                return (tree.Update() != 0) ? pRun.Company.GetLastErrorDescription() + " (oProductTree.Update())" : null;
            });
            return true;
        }

        // The number of a price list of the settings: -1 for the last purchase price, -2 for the last
        // evaluated price, 0 for the list of the bill of materials. An unknown list is logged and
        // gives false, as in DoPriceUpdate.
        private bool FindPriceList(UpdateRun pRun, string pPrefix, string pListName, out int pList)
        {
            pList = (pListName == LastPurchasePrice) ? -1 : ((pListName == LastEvaluatedPrice) ? -2 : 0);
            if ((pList != 0) || (pListName == BoMPriceList))
            {
                return true;
            }
            object[] row = pRun.Row("Select \"ListName\", \"ListNum\" from OPLN", 1, pListName);
            if (row == null)
            {
                pRun.Log(pPrefix + "La liste de prix " + pListName + " est introuvable (Recherche liste de prix)", clsGeneralSetting.Logger.En_LogDetail.Errors);
                return false;
            }
            pList = Conversions.ToInteger(row[1]);
            return true;
        }

        // The price of an item in a list (0 when it has no price there) with its currency, or its
        // last purchase price (converted to the system currency at the rate of its date when
        // pConvertDPA) or last evaluated price; pCurrency is "" when the item keeps none.
        private double ItemPrice(UpdateRun pRun, string pItemCode, int pList, bool pConvertDPA, out string pCurrency)
        {
            pCurrency = "";
            if ((pList == -1) || (pList == -2))
            {
                object[] item = pRun.Row("Select \"ItemCode\", \"LastPurPrc\", \"LastPurCur\", \"LastPurDat\", \"LstEvlPric\" from OITM", 1, pItemCode);
                if (item == null)
                {
                    throw new Exception("L'article " + pItemCode + " est introuvable");
                }
                if (pList == -2)
                {
                    return Conversions.ToDouble(item[4]);
                }
                double price = Conversions.ToDouble(item[1]);
                pCurrency = Conversions.ToString(item[2]);
                string system = pConvertDPA ? Conversions.ToString(pRun.Bridge.GetSystemCurrency().Fields.Item(0).Value) : "";
                if (pConvertDPA && (pCurrency != "") && (pCurrency != system))
                {
                    // The rates are those of the local currency.
                    DateTime date = Conversions.ToDate(item[3]);
                    string local = Conversions.ToString(pRun.Bridge.GetLocalCurrency().Fields.Item(0).Value);
                    if (pCurrency != local)
                    {
                        price *= Conversions.ToDouble(pRun.Bridge.GetCurrencyRate(pCurrency, date).Fields.Item(0).Value);
                    }
                    if (system != local)
                    {
                        price /= Conversions.ToDouble(pRun.Bridge.GetCurrencyRate(system, date).Fields.Item(0).Value);
                    }
                    pCurrency = system;
                }
                return price;
            }
            if (!pRun.Item.GetByKey(pItemCode))
            {
                throw new Exception("L'article " + pItemCode + " est introuvable : " + pRun.Company.GetLastErrorDescription());
            }
            for (int line = 0; line < pRun.Item.PriceList.Count; line++)
            {
                pRun.Item.PriceList.SetCurrentLine(line);
                if (pRun.Item.PriceList.PriceList == pList)
                {
                    pCurrency = pRun.Item.PriceList.Currency;
                    return pRun.Item.PriceList.Price;
                }
            }
            return 0;
        }

        // Writes an item's price in a list; returns null when done or the DI API's refusal.
        private string SetItemPrice(UpdateRun pRun, string pItemCode, int pList, double pPrice)
        {
            if (!pRun.Item.GetByKey(pItemCode))
            {
                return pRun.Company.GetLastErrorDescription() + " (oItem.GetByKey())";
            }
            for (int line = 0; line < pRun.Item.PriceList.Count; line++)
            {
                pRun.Item.PriceList.SetCurrentLine(line);
                if (pRun.Item.PriceList.PriceList == pList)
                {
                    pRun.Item.PriceList.Price = pPrice;
                    return (pRun.Item.Update() != 0) ? pRun.Company.GetLastErrorDescription() + " (oItem.Update())" : null;
                }
            }
            return "La liste de prix n° " + pList.ToString() + " est introuvable pour l'article " + pItemCode;
        }

        // The cost of a line's batches: their BasePriceZULots field (a batch field, OBTN; serial
        // numbers keep their details apart), weighted by the quantities allocated. False when the
        // line has no batch.
        private bool BatchCost(UpdateRun pRun, SAPbobsCOM.Document_Lines pLine, out double pCost)
        {
            double quantity = 0, total = 0;
            for (int row = 0; row < pLine.BatchNumbers.Count; row++)
            {
                pLine.BatchNumbers.SetCurrentLine(row);
                if (pLine.BatchNumbers.BatchNumber != "")
                {
                    object[] batch = pRun.Row("Select \"ItemCode\", \"DistNumber\", \"" + this.BasePriceZULots + "\" from OBTN", 2, pLine.ItemCode + "\t" + pLine.BatchNumbers.BatchNumber);
                    total += pLine.BatchNumbers.Quantity * ((batch == null) ? 0 : Conversions.ToDouble(batch[2]));
                    quantity += pLine.BatchNumbers.Quantity;
                }
            }
            pCost = (quantity == 0) ? 0 : total / quantity;
            return quantity != 0;
        }

        // The 'prix' of a query (run through ExecuteRead, so "S:" sends it to the secondary server);
        // false when it gives no row, and the price is then left as it is.
        private bool QueryPrice(UpdateRun pRun, string pPrefix, string pSQL, out double pPrice)
        {
            pRun.Detail(pPrefix + pSQL);
            ADODB.Recordset recordset = B1AutoPriceLists_Tools.ExecuteRead(pSQL, this.DBName);
            bool found = !recordset.EOF;
            pPrice = found ? Conversions.ToDouble(recordset.Fields["prix"].Value) : 0;
            recordset.Close();
            return found;
        }

        private void Precalcul(UpdateRun pRun, string pPrefix, string pSQL)
        {
            pRun.Log(pPrefix + "Exécution de la requete de précalcul", clsGeneralSetting.Logger.En_LogDetail.Minimal);
            pRun.Detail(pPrefix + pSQL);
            B1AutoPriceLists_Tools.ExecuteProc(pSQL, this.DBName);
        }
    }
}
