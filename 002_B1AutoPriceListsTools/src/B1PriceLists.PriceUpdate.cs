/*
 * Recomputes item prices in the price lists of an SAP Business One company through the DI API, in
 * two optional passes that run in order: an SQL pass, then a ZU pass. The SQL pass takes items
 * whose flag user field is 'Y', runs a configured query per item and list, writes the returned
 * price and currency, clears the flag and saves the item. The ZU pass, for each configured list,
 * selects items whose price line differs from a named item field or currency, and copies that
 * field and currency into the line. Both passes share one DI recordset, one business-object
 * manager and one error counter, and the manager is disposed on every exit.
 */
namespace B1_AutoPriceLists_Tools
{
    using System;
    using System.Collections;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.Runtime.Serialization;
    using System.Windows.Forms;
    using Microsoft.VisualBasic;
    using Microsoft.VisualBasic.CompilerServices;

    public partial class B1PriceLists : ISerializable
    {
        /// <summary>
        /// Runs the enabled passes and returns true only when no item failed; it returns false on a
        /// license refusal, a list that cannot be found, or any exception outside the per-item
        /// handling of the SQL pass. The three optional by-ref arguments can each be null: pInfos
        /// receives log messages, pProgressBar is reset for each item loop, and pMyApp gets a
        /// late-bound doEvents call after each progress change.
        /// </summary>
        public bool DoPriceUpdate([Optional][DefaultParameterValue(null)] ref ToolStripStatusLabel pInfos, [Optional][DefaultParameterValue(null)] ref ToolStripProgressBar pProgressBar, [Optional][DefaultParameterValue(null)] ref object pMyApp)
        {
            // Counts failed item saves in both passes, plus exceptions caught per item in the SQL
            // pass; it is only reported and tested at the end.
            int errorCount = 0;
            try
            {
                SAPbobsCOM.Company company = B1AutoPriceLists_Tools.GetConnection(this.DBName, null);
                // The connection is stored in SBOTools.SBOcomp before the manager is built, and
                // the manager itself only receives a null variable by reference.
                LorriNo.SBOTools.SBOcomp = company;
                SAPbobsCOM.Company refCompany = null;
                LorriNo.SBOTools.DI.BusinessObjectManager manager = new LorriNo.SBOTools.DI.BusinessObjectManager(ref refCompany);
                try
                {
                    SAPbobsCOM.Recordset recordset = (SAPbobsCOM.Recordset) manager.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset);
                    // Maps each price list name from OPLN to its number, for the SQL pass; the ZU
                    // pass queries list numbers on its own.
                    Hashtable listNumbers = new Hashtable();
                    recordset.DoQuery("Select \"ListName\",  \"ListNum\" from OPLN ");
                    while (!recordset.EoF)
                    {
                        // Hashtable.Add throws on a repeated name, which reaches the outer catch
                        // and makes the method return false before either pass starts.
                        listNumbers.Add(RuntimeHelpers.GetObjectValue(recordset.Fields.Item(0).Value), RuntimeHelpers.GetObjectValue(recordset.Fields.Item(1).Value));
                        recordset.MoveNext();
                    }
                    // The license check runs only when at least one pass is enabled, so a run with
                    // both passes off succeeds whatever the license options say.
                    if ((this.UpdatePricesFromSQL | this.UpdatePricesFromZU) && !LorriNo.LicenseLib.Options.ToUpper().Contains("UPDATELIST"))
                    {
                        this.addlogs("Mise à jour de liste de prix : Votre licence ne permet pas d'exécuter cette mise à jour", IXVINOR_GeneralServiceSettings.clsGeneralSetting.Logger.En_LogDetail.Critical, pInfos, RuntimeHelpers.GetObjectValue(pMyApp));
                        return false;
                    }
                    if (this.UpdatePricesFromSQL)
                    {
                        if (this.SQL_Do_Precalcul)
                        {
                            this.addlogs("Mise à jour SQL : Exécution de la requete de précalcul", IXVINOR_GeneralServiceSettings.clsGeneralSetting.Logger.En_LogDetail.Minimal, pInfos, RuntimeHelpers.GetObjectValue(pMyApp));
                            this.addlogs("Mise à jour SQL : " + this.SQL_Precalcul, IXVINOR_GeneralServiceSettings.clsGeneralSetting.Logger.En_LogDetail.Details, null, null);
                            // The SQL pass runs its pre-calculation through ExecuteProc on DBName,
                            // while the ZU pass runs its own through the DI recordset.
                            B1AutoPriceLists_Tools.ExecuteProc(this.SQL_Precalcul, this.DBName);
                        }
                        this.addlogs("Mise à jour SQL : Selection des articles à mettre à jour", IXVINOR_GeneralServiceSettings.clsGeneralSetting.Logger.En_LogDetail.Minimal, pInfos, RuntimeHelpers.GetObjectValue(pMyApp));
                        // Items are picked by a Y flag. The flag is either the configured
                        // item-specific user field or U_IXVINOR_B1APL_TOUPD.
                        string flagField = Conversions.ToString(Interaction.IIf(this.SQL_LoadItemSpecificZUMode, this.SQL_LoadItemSpecificZU, "U_IXVINOR_B1APL_TOUPD"));
                        // The complement is appended after " and " only when it is not blank once
                        // trimmed; for example, with the default flag and complement "x=1" the
                        // query ends with "='Y' and x=1", while a complement of spaces adds
                        // nothing.
                        recordset.DoQuery(Conversions.ToString(Operators.AddObject("Select \"ItemCode\" from OITM where \"" + flagField + "\"='Y'", Interaction.IIf(Operators.CompareString(this.SQL_LoadItemComplement.Trim(), "", false) != 0, " and " + this.SQL_LoadItemComplement, ""))));
                        SAPbobsCOM.Items item = (SAPbobsCOM.Items) manager.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oItems);
                        if (pProgressBar != null)
                        {
                            // The bar is sized to the number of selected items, so each item
                            // advances it by one.
                            pProgressBar.Maximum = recordset.RecordCount;
                            pProgressBar.Minimum = 0;
                            pProgressBar.Value = 0;
                            if (pMyApp != null)
                            {
                                NewLateBinding.LateCall(pMyApp, null, "doEvents", new object[0], null, null, null, true);
                            }
                        }
                        if (!recordset.EoF)
                        {
                            // Binding the recordset to the Items browser loads each selected
                            // ItemCode as the current item; MoveNext at the end of the loop moves
                            // to the next one.
                            item.Browser.Recordset = recordset;
                            while (!item.Browser.EoF)
                            {
                                try
                                {
                                    // Every configured list is applied to the same item object
                                    // before one save; with a list count of zero the item is still
                                    // saved with its flag cleared.
                                    int listCount = this.SQL_ListCount - 1;
                                    for (int listIndex = 0; listIndex <= listCount; listIndex++)
                                    {
                                        // A name missing from the table yields null, which
                                        // converts to 0, and the line search below then decides
                                        // whether that list exists on the item.
                                        int priceListNum = Conversions.ToInteger(listNumbers[this.get_SQL_ListName(listIndex)]);
                                        this.addlogs("Mise à jour SQL : Article " + item.ItemCode + "(" + this.get_SQL_ListName(listIndex) + ")", IXVINOR_GeneralServiceSettings.clsGeneralSetting.Logger.En_LogDetail.Minimal, pInfos, RuntimeHelpers.GetObjectValue(pMyApp));
                                        int lineCount = item.PriceList.Count - 1;
                                        // Linear scan of the item's price lines; on a match the
                                        // current line stays on it, otherwise the loop ends on the
                                        // last line.
                                        for (int lineIndex = 0; lineIndex <= lineCount; lineIndex++)
                                        {
                                            item.PriceList.SetCurrentLine(lineIndex);
                                            if (item.PriceList.PriceList == priceListNum)
                                            {
                                                break;
                                            }
                                        }
                                        // Reading the current line again tells a match apart from
                                        // a scan that ran out; in that case the whole run stops
                                        // with false, leaving this item and all later items
                                        // unsaved with their flags still 'Y'.
                                        if (item.PriceList.PriceList != priceListNum)
                                        {
                                            this.addlogs("Mise à jour SQL : La liste de prix " + this.get_SQL_ListName(listIndex) + " est introuvable (Recherche liste de prix)", IXVINOR_GeneralServiceSettings.clsGeneralSetting.Logger.En_LogDetail.Errors, pInfos, RuntimeHelpers.GetObjectValue(pMyApp));
                                            return false;
                                        }
                                        // At file log level 6 or higher, a count and latest
                                        // LastCalc from OPT1_STORE_CMUP are logged for the item
                                        // before and after the source query; failures of these log
                                        // queries are only logged and never counted as errors.
                                        if (6.0 <= Conversions.ToDouble(B1AutoPriceLists_Tools.logger._LogInFileLevel))
                                        {
                                            try
                                            {
                                                ADODB.Recordset logRecordset = B1AutoPriceLists_Tools.ExecuteRead("SELECT COUNT(*) AS \"Nb\", MAX(\"LastCalc\") AS \"LastCalc\" FROM OPT1_STORE_CMUP WHERE \"ItemCode\"= '" + IXVINOR_ClassLib.Objets.StrClean(item.ItemCode, false) + "' ", this.DBName);
                                                if (!logRecordset.EOF)
                                                {
                                                    this.addlogs(Conversions.ToString(Operators.AddObject("Mise à jour SQL : " + IXVINOR_ClassLib.Objets.StrClean(item.ItemCode, false) + " : Avant - Nb = " + logRecordset.Fields["Nb"].Value.ToString() + " - LastCalc = ", logRecordset.Fields["LastCalc"].Value)), IXVINOR_GeneralServiceSettings.clsGeneralSetting.Logger.En_LogDetail.Details, null, null);
                                                }
                                                logRecordset.Close();
                                                logRecordset = null;
                                            }
                                            catch (Exception ex)
                                            {
                                                ProjectData.SetProjectError(ex);
                                                this.addlogs("Mise à jour SQL : " + IXVINOR_ClassLib.Objets.StrClean(item.ItemCode, false) + " : Avant - Erreur requête log : " + ex.Message + ex.StackTrace, IXVINOR_GeneralServiceSettings.clsGeneralSetting.Logger.En_LogDetail.Details, null, null);
                                                ProjectData.ClearProjectError();
                                            }
                                        }
                                        // The configured source query for this list is made per
                                        // item by replacing $[ItemCode] with the StrClean result
                                        // of the code; the same text is built for the log, the
                                        // execution and the completion log.
                                        this.addlogs("Mise à jour SQL : " + this.get_SQL_Src(listIndex).Replace("$[ItemCode]", IXVINOR_ClassLib.Objets.StrClean(item.ItemCode, false)), IXVINOR_GeneralServiceSettings.clsGeneralSetting.Logger.En_LogDetail.Details, null, null);
                                        ADODB.Recordset priceRecordset = B1AutoPriceLists_Tools.ExecuteRead(this.get_SQL_Src(listIndex).Replace("$[ItemCode]", IXVINOR_ClassLib.Objets.StrClean(item.ItemCode, false)), this.DBName);
                                        this.addlogs("Mise à jour SQL : " + this.get_SQL_Src(listIndex).Replace("$[ItemCode]", IXVINOR_ClassLib.Objets.StrClean(item.ItemCode, false)) + " : Done ", IXVINOR_GeneralServiceSettings.clsGeneralSetting.Logger.En_LogDetail.Details, null, null);
                                        // Only the first row is read, and it must have columns
                                        // named "prix" and "devise"; an empty result leaves the
                                        // line price as it was, yet the item is still saved with
                                        // its flag cleared.
                                        if (!priceRecordset.EOF)
                                        {
                                            item.PriceList.Price = Conversions.ToDouble(priceRecordset.Fields["prix"].Value);
                                            // A blank currency, as returned by GetStr, falls back
                                            // to "EUR"; otherwise the column value is written
                                            // unchanged.
                                            if (Operators.CompareString(IXVINOR_ClassLib.Objets.GetStr(RuntimeHelpers.GetObjectValue(priceRecordset.Fields["devise"].Value), false), "", false) == 0)
                                            {
                                                item.PriceList.Currency = "EUR";
                                            }
                                            else
                                            {
                                                item.PriceList.Currency = Conversions.ToString(priceRecordset.Fields["devise"].Value);
                                            }
                                        }
                                        priceRecordset.Close();
                                        priceRecordset = null;
                                        // This second snapshot is taken after the source query has
                                        // run but before item.Update below.
                                        if (6.0 <= Conversions.ToDouble(B1AutoPriceLists_Tools.logger._LogInFileLevel))
                                        {
                                            try
                                            {
                                                ADODB.Recordset logRecordset = B1AutoPriceLists_Tools.ExecuteRead("SELECT COUNT(*) AS \"Nb\", MAX(\"LastCalc\") AS \"LastCalc\" FROM OPT1_STORE_CMUP WHERE \"ItemCode\"= '" + IXVINOR_ClassLib.Objets.StrClean(item.ItemCode, false) + "' ", this.DBName);
                                                if (!logRecordset.EOF)
                                                {
                                                    this.addlogs(Conversions.ToString(Operators.AddObject("Mise à jour SQL : " + IXVINOR_ClassLib.Objets.StrClean(item.ItemCode, false) + " : Après - Nb = " + logRecordset.Fields["Nb"].Value.ToString() + " - LastCalc = ", logRecordset.Fields["LastCalc"].Value)), IXVINOR_GeneralServiceSettings.clsGeneralSetting.Logger.En_LogDetail.Details, null, null);
                                                }
                                                logRecordset.Close();
                                                logRecordset = null;
                                            }
                                            catch (Exception ex)
                                            {
                                                ProjectData.SetProjectError(ex);
                                                this.addlogs("Mise à jour SQL : " + IXVINOR_ClassLib.Objets.StrClean(item.ItemCode, false) + " : Après - Erreur requête log : " + ex.Message + ex.StackTrace, IXVINOR_GeneralServiceSettings.clsGeneralSetting.Logger.En_LogDetail.Details, null, null);
                                                ProjectData.ClearProjectError();
                                            }
                                        }
                                    }
                                    // The flag is cleared in the same save as the prices, so an
                                    // item whose Update fails keeps 'Y' in the database and is
                                    // picked again by the next run.
                                    item.UserFields.Fields.Item(flagField).Value = "N";
                                    // A nonzero result from Update is logged with the company's
                                    // last error text and counted, and the loop moves on to the
                                    // next item.
                                    if (item.Update() != 0)
                                    {
                                        this.addlogs("Mise à jour SQL : La mise à jour de l'article " + item.ItemCode + " à échouée : " + company.GetLastErrorDescription() + " (oItem.Update())", IXVINOR_GeneralServiceSettings.clsGeneralSetting.Logger.En_LogDetail.Warnings, pInfos, RuntimeHelpers.GetObjectValue(pMyApp));
                                        errorCount++;
                                    }
                                    else
                                    {
                                        this.addlogs("Mise à jour SQL : La mise à jour de l'article " + item.ItemCode + " effectuée ", IXVINOR_GeneralServiceSettings.clsGeneralSetting.Logger.En_LogDetail.Minimal, pInfos, RuntimeHelpers.GetObjectValue(pMyApp));
                                    }
                                }
                                catch (Exception ex)
                                {
                                    // Any exception while processing one item is logged and
                                    // counted, and processing continues with the next item instead
                                    // of aborting the pass.
                                    ProjectData.SetProjectError(ex);
                                    this.addlogs("Mise à jour SQL : La mise à jour de l'article " + item.ItemCode + " à échouée : " + ex.Message + ex.StackTrace, IXVINOR_GeneralServiceSettings.clsGeneralSetting.Logger.En_LogDetail.Warnings, pInfos, RuntimeHelpers.GetObjectValue(pMyApp));
                                    errorCount++;
                                    ProjectData.ClearProjectError();
                                }
                                // The bar only moves while below its maximum, so extra rows cannot
                                // push Value past Maximum.
                                if ((pProgressBar != null) && (pProgressBar.Maximum > pProgressBar.Value))
                                {
                                    pProgressBar.Value = pProgressBar.Value + 1;
                                    if (pMyApp != null)
                                    {
                                        NewLateBinding.LateCall(pMyApp, null, "doEvents", new object[0], null, null, null, true);
                                    }
                                }
                                System.GC.Collect();
                                item.Browser.MoveNext();
                            }
                            this.addlogs("Mise à jour des articles depuis SQL effectué sur " + this.DBName + ".", IXVINOR_GeneralServiceSettings.clsGeneralSetting.Logger.En_LogDetail.Information, pInfos, RuntimeHelpers.GetObjectValue(pMyApp));
                        }
                        else
                        {
                            this.addlogs("Mise à jour des articles depuis SQL sur " + this.DBName + " : pas de MAJ", IXVINOR_GeneralServiceSettings.clsGeneralSetting.Logger.En_LogDetail.Information, pInfos, RuntimeHelpers.GetObjectValue(pMyApp));
                        }
                    }
                    // Runs after the SQL pass when both are enabled, so its selection sees prices
                    // the SQL pass has already saved.
                    if (this.UpdatePricesFromZU)
                    {
                        if (this.ZU_Do_Precalcul)
                        {
                            this.addlogs("Mise à jour depuis ZU : Exécution de la requete de précalcul", IXVINOR_GeneralServiceSettings.clsGeneralSetting.Logger.En_LogDetail.Minimal, pInfos, RuntimeHelpers.GetObjectValue(pMyApp));
                            this.addlogs("Mise à jour depuis ZU : " + this.ZU_Precalcul, IXVINOR_GeneralServiceSettings.clsGeneralSetting.Logger.En_LogDetail.Details, null, null);
                            // Unlike the SQL pass, this pre-calculation runs through the shared DI
                            // recordset, whose contents are replaced by the list lookup below.
                            recordset.DoQuery(this.ZU_Precalcul);
                        }
                        int listCount = this.ZU_ListCount - 1;
                        for (int listIndex = 0; listIndex <= listCount; listIndex++)
                        {
                            // The indexer value is used as a price list name; each name is looked
                            // up separately, and the first missing one stops the run with false.
                            recordset.DoQuery("Select \"ListNum\" from OPLN where \"ListName\"='" + IXVINOR_ClassLib.Objets.StrClean(this[listIndex], false) + "'");
                            if (recordset.EoF)
                            {
                                this.addlogs("Mise à jour depuis ZU : La liste de prix " + this[listIndex] + " est introuvable (Recherche liste de prix)", IXVINOR_GeneralServiceSettings.clsGeneralSetting.Logger.En_LogDetail.Errors, pInfos, RuntimeHelpers.GetObjectValue(pMyApp));
                                return false;
                            }
                            int priceListNum = Conversions.ToInteger(recordset.Fields.Item(0).Value);
                            // A new Items object is taken for each list and bound below to that
                            // list's own selection.
                            SAPbobsCOM.Items item = (SAPbobsCOM.Items) manager.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oItems);
                            this.addlogs("Mise à jour depuis ZU : Selection des articles à mettre à jour", IXVINOR_GeneralServiceSettings.clsGeneralSetting.Logger.En_LogDetail.Minimal, pInfos, RuntimeHelpers.GetObjectValue(pMyApp));
                            // Selects items whose line in this list differs from the item field
                            // named by get_ZU_Src, with null prices treated as 0, or whose
                            // currency differs from get_ZU_Devise, with a null currency treated as
                            // equal; for example, a field value of 12.5 against a line price of 12
                            // selects the item, while 12.5 against 12.5 in the same currency does
                            // not.
                            string commandText = "Select OITM.\"ItemCode\" from OITM Left join ITM1 on ITM1.\"ItemCode\"=OITM.\"ItemCode\" where ITM1.\"PriceList\"=" + priceListNum.ToString() + " and (coalesce(ITM1.\"Price\",0)<>coalesce(OITM.\"" + this.get_ZU_Src(listIndex) + "\",0) or coalesce(ITM1.\"Currency\",'" + IXVINOR_ClassLib.Objets.StrClean(this.get_ZU_Devise(listIndex), false) + "')<>'" + IXVINOR_ClassLib.Objets.StrClean(this.get_ZU_Devise(listIndex), false) + "')";
                            this.addlogs("Mise à jour depuis ZU : " + commandText, IXVINOR_GeneralServiceSettings.clsGeneralSetting.Logger.En_LogDetail.Details, null, null);
                            recordset.DoQuery(commandText);
                            if (pProgressBar != null)
                            {
                                pProgressBar.Maximum = recordset.RecordCount;
                                pProgressBar.Minimum = 0;
                                pProgressBar.Value = 0;
                                if (pMyApp != null)
                                {
                                    NewLateBinding.LateCall(pMyApp, null, "doEvents", new object[0], null, null, null, true);
                                }
                            }
                            this.addlogs("Mise à jour depuis ZU : Articles à mettre à jour : " + recordset.RecordCount.ToString(), IXVINOR_GeneralServiceSettings.clsGeneralSetting.Logger.En_LogDetail.Minimal, pInfos, RuntimeHelpers.GetObjectValue(pMyApp));
                            // Holds the position of this list's line; it is found on the first
                            // item and reused for every later item of the same list, so the scan
                            // runs once per list.
                            int priceLineIndex = -1;
                            if (!recordset.EoF)
                            {
                                item.Browser.Recordset = recordset;
                                while (!item.Browser.EoF)
                                {
                                    this.addlogs("Mise à jour depuis ZU : Mise à jour de l'article " + item.ItemCode, IXVINOR_GeneralServiceSettings.clsGeneralSetting.Logger.En_LogDetail.Minimal, pInfos, RuntimeHelpers.GetObjectValue(pMyApp));
                                    if (priceLineIndex == -1)
                                    {
                                        int lineCount = item.PriceList.Count - 1;
                                        for (int lineIndex = 0; lineIndex <= lineCount; lineIndex++)
                                        {
                                            item.PriceList.SetCurrentLine(lineIndex);
                                            if (item.PriceList.PriceList == priceListNum)
                                            {
                                                priceLineIndex = lineIndex;
                                                break;
                                            }
                                        }
                                        // Reached only on the first item, since later items skip
                                        // the scan; an item without this list ends the whole run
                                        // with false.
                                        if (item.PriceList.PriceList != priceListNum)
                                        {
                                            this.addlogs("Mise à jour depuis ZU : La liste de prix " + this[listIndex] + " est introuvable (Recherche liste de prix)", IXVINOR_GeneralServiceSettings.clsGeneralSetting.Logger.En_LogDetail.Errors, pInfos, RuntimeHelpers.GetObjectValue(pMyApp));
                                            return false;
                                        }
                                    }
                                    item.PriceList.SetCurrentLine(priceLineIndex);
                                    // The price comes from the item's own user field named by
                                    // get_ZU_Src, and the currency is always overwritten with
                                    // get_ZU_Devise, blank or not.
                                    item.PriceList.Price = Conversions.ToDouble(item.UserFields.Fields.Item(this.get_ZU_Src(listIndex)).Value);
                                    item.PriceList.Currency = this.get_ZU_Devise(listIndex);
                                    // Failed saves are logged and counted; this pass has no
                                    // per-item catch, so an exception here reaches the outer catch
                                    // and ends the run with false.
                                    if (item.Update() != 0)
                                    {
                                        this.addlogs("Mise à jour depuis ZU : La mise à jour de l'article " + item.ItemCode + " à échouée : " + company.GetLastErrorDescription() + " (oItem.Update())", IXVINOR_GeneralServiceSettings.clsGeneralSetting.Logger.En_LogDetail.Warnings, pInfos, RuntimeHelpers.GetObjectValue(pMyApp));
                                        errorCount++;
                                    }
                                    if ((pProgressBar != null) && (pProgressBar.Maximum > pProgressBar.Value))
                                    {
                                        pProgressBar.Value = pProgressBar.Value + 1;
                                        if (pMyApp != null)
                                        {
                                            NewLateBinding.LateCall(pMyApp, null, "doEvents", new object[0], null, null, null, true);
                                        }
                                    }
                                    System.GC.Collect();
                                    item.Browser.MoveNext();
                                }
                                this.addlogs("Mise à jour de la liste de prix " + this[listIndex] + " effectué a partir de la ZU " + this.get_ZU_Src(listIndex) + " sur " + this.DBName + ".", IXVINOR_GeneralServiceSettings.clsGeneralSetting.Logger.En_LogDetail.Information, pInfos, RuntimeHelpers.GetObjectValue(pMyApp));
                            }
                            else
                            {
                                this.addlogs("Mise à jour de la liste de prix " + this[listIndex] + " a partir de la ZU " + this.get_ZU_Src(listIndex) + " sur " + this.DBName + " : pas de MAJ ", IXVINOR_GeneralServiceSettings.clsGeneralSetting.Logger.En_LogDetail.Information, pInfos, RuntimeHelpers.GetObjectValue(pMyApp));
                            }
                        }
                    }
                }
                finally
                {
                    // Runs on the early returns inside both passes as well as on normal completion
                    // and exceptions.
                    if (manager != null)
                    {
                        manager.Dispose();
                    }
                }
                // The summary with the error count is logged only when at least one pass was
                // enabled.
                if (this.UpdatePricesFromZU | this.UpdatePricesFromSQL)
                {
                    this.addlogs("Mise à jour des listes de prix sur " + this.DBName + ". " + errorCount.ToString() + " erreur detectées", IXVINOR_GeneralServiceSettings.clsGeneralSetting.Logger.En_LogDetail.Information, pInfos, RuntimeHelpers.GetObjectValue(pMyApp));
                }
            }
            catch (Exception ex)
            {
                // An exception here discards errorCount, and the method reports failure whatever
                // the passes had saved before it.
                ProjectData.SetProjectError(ex);
                this.addlogs("Exception sur DoPriceUpdate : " + ex.Message + " (" + ex.Source + ")\r\n" + ex.StackTrace, IXVINOR_GeneralServiceSettings.clsGeneralSetting.Logger.En_LogDetail.Errors, pInfos, RuntimeHelpers.GetObjectValue(pMyApp));
                ProjectData.ClearProjectError();
                return false;
            }
            // True when no save failed and no per-item exception was caught; a run with both
            // passes disabled also returns true.
            return errorCount == 0;
        }
    }
}
