' Installs a set of SQL objects (views, functions, tables with indexes, procedures) from embedded
' script resources into a company database, then configures a B1PriceLists object so that later
' price list or batch field updates call the installed procedures. The two public entry points
' open an SAP Business One company connection and an ADO connection, then dispatch on an enum
' value to one of three private installers. Each installer checks the server setup, shows
' FrmParamsCMUP, drops existing objects if force rebuild is ticked, and creates only the objects
' that are missing. It then builds stored call strings from the form options and copies a
' transaction notification line to the clipboard. Form options reach the procedures only through
' string concatenation, so the argument order in these strings must match the procedure signatures
' held in the resources.
Imports LorriNo
Imports IXVINOR_ClassLib
Imports B1_AutoPriceLists_Tools

''' <summary>
''' All members are Shared and the class keeps no fields. Each installer points the shared
''' SBOTools.SBOcomp at the chosen company before any SBOTools call it makes.
''' </summary>
Public Class clsInstallPackage
    ''' <summary>
    ''' Target of InstallSQLPackageOnSociete. CMUP_FOR_MSSQL needs a non-HANA company, CMUP_FOR_B1H
    ''' needs a HANA company, and CMUP_FOR_B1A needs a non-HANA company whose settings activate a
    ''' server of type HANA; each installer enforces its own rule.
    ''' </summary>
    Public Enum PackageSQL
        CMUP_FOR_MSSQL = 0
        CMUP_FOR_B1H = 1
        CMUP_FOR_B1A = 2
    End Enum

    ''' <summary>
    ''' Has a single value, so InstallLotsPackageOnSociete is the only caller in this class that
    ''' runs the HANA installer in batch mode (pInstallSQL False).
    ''' </summary>
    Public Enum PackageLots
        CMUP_LOTS_FOR_HANA = 0
    End Enum

    ''' <summary>
    ''' Entry point for price list mode. The two _LOTS_ installers are called with True, so they
    ''' configure pSociete for price list updates rather than batch fields. pSociete is passed ByRef
    ''' and the installers set its properties.
    ''' </summary>
    Public Shared Sub InstallSQLPackageOnSociete(ByRef pSociete As B1PriceLists, pPackage As PackageSQL)
        Dim mComp As SAPbobsCOM.Company
        Dim newadocn As ADODB.Connection

        'Connections
        mComp = GetConnection(pSociete.DBName, Nothing)
        ' InstallCMUP_LOTS_FOR_B1A opens its own connections instead of using this one.
        newadocn = B1AutoPriceLists_Tools.Settings(False).DBItem(pSociete.DBName).GetADOcnx(True)

        ' There is no Case Else, so a value outside the enum does nothing after the connections
        ' are opened.
        Select Case pPackage
            Case PackageSQL.CMUP_FOR_B1H
                InstallCMUP_LOTS_FOR_HANA(pSociete, mComp, newadocn, True)
            Case PackageSQL.CMUP_FOR_B1A
                InstallCMUP_LOTS_FOR_B1A(pSociete, mComp, newadocn, True)
            Case PackageSQL.CMUP_FOR_MSSQL
                InstallCMUP_FOR_MSSQL(pSociete, mComp, newadocn)
        End Select

    End Sub

    ''' <summary>
    ''' Entry point for batch mode. It opens the same two connections as InstallSQLPackageOnSociete
    ''' and passes False, so the HANA installer fills the batch field settings of pSociete rather
    ''' than a price list row.
    ''' </summary>
    Public Shared Sub InstallLotsPackageOnSociete(ByRef pSociete As B1PriceLists, pPackage As PackageLots)
        Dim mComp As SAPbobsCOM.Company
        Dim newadocn As ADODB.Connection

        'Connections
        mComp = GetConnection(pSociete.DBName, Nothing)
        ' Across this class, GetADOcnx(True) is the connection used against the company database
        ' and GetADOcnx(False) the one used against the configured server database.
        newadocn = B1AutoPriceLists_Tools.Settings(False).DBItem(pSociete.DBName).GetADOcnx(True)

        Select Case pPackage
            Case PackageLots.CMUP_LOTS_FOR_HANA
                InstallCMUP_LOTS_FOR_HANA(pSociete, mComp, newadocn, False)
        End Select

    End Sub

    ''' <summary>
    ''' Installer for a non-HANA company. It uses only the MSSQL script set, none of the _BySN
    ''' objects. It leaves the load rate and exchange difference boxes at their form defaults and
    ''' never reads them. It stores a per-item EXEC with no precalculation, and it registers no
    ''' formatted searches.
    ''' </summary>
    Private Shared Sub InstallCMUP_FOR_MSSQL(ByRef pSociete As B1PriceLists, pComp As SAPbobsCOM.Company, adocn As ADODB.Connection)
        ' A HANA company is refused with a warning before the form opens, so neither the database
        ' nor pSociete is touched.
        If pComp.DbServerType = SAPbobsCOM.BoDataServerTypes.dst_HANADB Then
            MsgBox("Ce package est réservé à la version MSSQL de SAP. Impossible de l'installer.", vbOKOnly + MsgBoxStyle.Exclamation)
            Exit Sub
        Else
            Dim pForm As New FrmParamsCMUP

            'Connections
            SBOTools.SBOcomp = pComp

            ' Cancelling the dialog skips every drop, create and setting change; only the
            ' cancellation message appears.
            If pForm.ShowDialog() = Windows.Forms.DialogResult.OK Then
                'Suppression des objects éventuels
                If pForm.chForceRebuild.Checked = True Then
                    If ADOTools.ViewExists(adocn, pComp.CompanyDB, "SYMETIX_vwPDNOpenFreight", ADOTools.en_DataServerTypes.MSSQL) Then
                        adocn.Execute("DROP VIEW ""SYMETIX_vwPDNOpenFreight""")
                    End If

                    If ADOTools.ViewExists(adocn, pComp.CompanyDB, "SYMETIX_vwDocLinesFreight", ADOTools.en_DataServerTypes.MSSQL) Then
                        adocn.Execute("DROP VIEW ""SYMETIX_vwDocLinesFreight""")
                    End If

                    If ADOTools.FunctionExists(adocn, pComp.CompanyDB, "SYMETIX_fnDetailValoStock_Part1", pComp.DbServerType) Then
                        adocn.Execute("DROP Function ""SYMETIX_fnDetailValoStock_Part1""")
                    End If

                    If ADOTools.FunctionExists(adocn, pComp.CompanyDB, "SYMETIX_fnDetailValoStock_Part2", pComp.DbServerType) Then
                        adocn.Execute("DROP Function ""SYMETIX_fnDetailValoStock_Part2""")
                    End If

                    If ADOTools.TableExists(adocn, pComp.CompanyDB, "SYMETIX_STORE_CMUP", pComp.DbServerType) Then
                        ' Dropping the table discards its stored rows; the creation block
                        ' recreates it empty together with its indexes.
                        adocn.Execute("DROP TABLE ""SYMETIX_STORE_CMUP""")
                    End If

                    If ADOTools.ProcedureExists(adocn, pComp.CompanyDB, "SYMETIX_spPrepareItemCMUPDate", pComp.DbServerType) Then
                        adocn.Execute("DROP PROCEDURE ""SYMETIX_spPrepareItemCMUPDate""")
                    End If

                    If ADOTools.FunctionExists(adocn, pComp.CompanyDB, "SYMETIX_fnGetItemCMUPDate", pComp.DbServerType) Then
                        adocn.Execute("DROP Function ""SYMETIX_fnGetItemCMUPDate""")
                    End If

                    If ADOTools.ProcedureExists(adocn, pComp.CompanyDB, "SYMETIX_APL_spDetectedStockMvt", pComp.DbServerType) Then
                        adocn.Execute("DROP PROCEDURE ""SYMETIX_APL_spDetectedStockMvt""")
                    End If

                End If

                'Creation des objects
                If Not ADOTools.ViewExists(adocn, pComp.CompanyDB, "SYMETIX_vwPDNOpenFreight", ADOTools.en_DataServerTypes.MSSQL) Then
                    adocn.Execute(My.Resources.CMUP_MSSQL_PROC._A_SYMETIX_vwPDNOpenFreight)
                End If

                If Not ADOTools.ViewExists(adocn, pComp.CompanyDB, "SYMETIX_vwDocLinesFreight", ADOTools.en_DataServerTypes.MSSQL) Then
                    adocn.Execute(My.Resources.CMUP_MSSQL_PROC.A_SYMETIX_vwDocLinesFreight)
                End If

                If Not ADOTools.FunctionExists(adocn, pComp.CompanyDB, "SYMETIX_fnDetailValoStock_Part1", pComp.DbServerType) Then
                    adocn.Execute(My.Resources.CMUP_MSSQL_PROC.B_SYMETIX_fnDetailValoStock_Part1)
                End If

                If Not ADOTools.FunctionExists(adocn, pComp.CompanyDB, "SYMETIX_fnDetailValoStock_Part2", pComp.DbServerType) Then
                    adocn.Execute(My.Resources.CMUP_MSSQL_PROC.C_SYMETIX_fnDetailValoStock_Part2)
                End If

                If Not ADOTools.TableExists(adocn, pComp.CompanyDB, "SYMETIX_STORE_CMUP", pComp.DbServerType) Then
                    ' The two index scripts run only when the table is created here. If the table
                    ' already exists, its indexes are not checked.
                    adocn.Execute(My.Resources.CMUP_MSSQL_PROC.D_SYMETIX_STORE_CMUP)
                    adocn.Execute(My.Resources.CMUP_MSSQL_PROC.E_IDX_Item)
                    adocn.Execute(My.Resources.CMUP_MSSQL_PROC.F_IDX_Methode)
                End If

                If Not ADOTools.ProcedureExists(adocn, pComp.CompanyDB, "SYMETIX_spPrepareItemCMUPDate", pComp.DbServerType) Then
                    adocn.Execute(My.Resources.CMUP_MSSQL_PROC.G_SYMETIX_spPrepareItemCMUPDate)
                End If

                If Not ADOTools.FunctionExists(adocn, pComp.CompanyDB, "SYMETIX_fnGetItemCMUPDate", pComp.DbServerType) Then
                    adocn.Execute(My.Resources.CMUP_MSSQL_PROC.H_SYMETIX_fnGetItemCMUPDate)
                End If

                If Not ADOTools.ProcedureExists(adocn, pComp.CompanyDB, "SYMETIX_APL_spDetectedStockMvt", pComp.DbServerType) Then
                    adocn.Execute(My.Resources.CMUP_MSSQL_PROC.I_SYMETIX_APL_spDetectedStockMvt)
                End If


                ' These two flags select the SQL price mode without a precalculation pass,
                ' matching the single per-item EXEC stored below.
                pSociete.UpdatePricesFromSQL = True

                pSociete.SQL_Do_Precalcul = False
                ' The price list row targets the first name returned from OPLN. The stored
                ' call keeps '$[ItemCode]' as literal text and passes, in order: warehouse (''
                ' when all warehouses is checked), freight Y/N, additional costs Y/N, ordering
                ' flag (Y system date, D document order, N otherwise) and a final 'N'.
                ' Example, with W as the cleaned warehouse text, freight only and document
                ' order: EXEC "SYMETIX_spPrepareItemCMUPDate" '$[ItemCode]' ,'W', 'Y', 'N',
                ' 'D', 'N'.
                pSociete.AddPriceList_FromSQL(SBOTools.GetSelect("SELECT TOP 1 ""ListName"" from OPLN"), "EXEC ""SYMETIX_spPrepareItemCMUPDate"" '$[ItemCode]' ,'" &
                                              IIf(pForm.chAllMag.Checked = True, "", StrClean(pForm.tMagasin.Text, False)) &
                                              "', '" &
                                              IIf(pForm.chInclFrets.Checked = True, "Y", "N") &
                                              "', '" &
                                              IIf(pForm.chInclCtsAdd.Checked = True, "Y", "N") &
                                              "', '" &
                                              IIf(pForm.rbOrderBySysDate.Checked = True, "Y", IIf(pForm.rbOrderByDocOrder.Checked = True, "D", "N")) &
                                              "', 'N'")

                ' The notification line is only placed on the clipboard and shown to the user.
                ' Nothing in this class changes SBO_SP_TransactionNotification, so the detection
                ' procedure only runs after someone pastes the line there. Clipboard access needs
                ' an STA thread.
                Clipboard.SetData(DataFormats.Text, "EXEC SYMETIX_APL_spDetectedStockMvt @object_type , @transaction_type ,@num_of_cols_in_key ,@list_of_key_cols_tab_del ,@list_of_cols_val_tab_del")

                MsgBox("Installation effectuée." & vbCrLf & "Merci de bien vouloir coller le code suivant dans la procédure SBO_SP_TransactionNotification." & vbCrLf & "EXEC SYMETIX_APL_spDetectedStockMvt @object_type , @transaction_type ,@num_of_cols_in_key ,@list_of_key_cols_tab_del ,@list_of_cols_val_tab_del" & vbCrLf & "Ce code a été placé dans le presse papier.", MsgBoxStyle.Information)
            Else
                ' Nothing was installed or changed on this path.
                MsgBox("Installation annulée.", MsgBoxStyle.Information)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Installer for a HANA company. pInstallSQL True configures the price list row and registers
    ''' two formatted searches; False configures the batch user field and registers one search. It
    ''' handles the same base objects as the MSSQL installer, taken from the HANA script set, plus
    ''' temporary tables, extra views and the _BySN routines.
    ''' </summary>
    Private Shared Sub InstallCMUP_LOTS_FOR_HANA(ByRef pSociete As B1PriceLists, pComp As SAPbobsCOM.Company, adocn As ADODB.Connection, pInstallSQL As Boolean)
        ' Any non-HANA company is refused before the form opens.
        If pComp.DbServerType <> SAPbobsCOM.BoDataServerTypes.dst_HANADB Then
            MsgBox("Ce package est réservé à la version B1H de SAP. Impossible de l'installer.", vbOKOnly + MsgBoxStyle.Exclamation)
            Exit Sub
        Else
            Dim pForm As New FrmParamsCMUP
            Dim recSQL As String
            Dim dashBoardTitle As String
            Dim dashBoardPrecalc As String
            Dim pItemMeth As String
            Dim actQuery As String
            Dim pMethodKey As String = ""
            Dim pMessage As String

            ' These two options are shown only by the _LOTS_ installers. Their values feed the
            ' load rate and exchange difference arguments, the method key and the label.
            pForm.chInclExchDiff.Visible = True
            pForm.chInclTauxCharge.Visible = True

            'Connections
            SBOTools.SBOcomp = pComp


            If pForm.ShowDialog() = Windows.Forms.DialogResult.OK Then
                'Suppression des objects éventuels
                If pForm.chForceRebuild.Checked = True Then
                    If ADOTools.ViewExists(adocn, pComp.CompanyDB, "SYMETIX_vwPDNOpenFreight", ADOTools.en_DataServerTypes.HanaDB) Then
                        adocn.Execute("DROP VIEW ""SYMETIX_vwPDNOpenFreight""")
                    End If

                    If ADOTools.ViewExists(adocn, pComp.CompanyDB, "SYMETIX_vwDocLinesFreight", ADOTools.en_DataServerTypes.HanaDB) Then
                        adocn.Execute("DROP VIEW ""SYMETIX_vwDocLinesFreight""")
                    End If

                    If ADOTools.FunctionExists(adocn, pComp.CompanyDB, "SYMETIX_fnDetailValoStock_Part1", ADOTools.en_DataServerTypes.HanaDB) Then
                        adocn.Execute("DROP Function ""SYMETIX_fnDetailValoStock_Part1""")
                    End If

                    If ADOTools.FunctionExists(adocn, pComp.CompanyDB, "SYMETIX_fnDetailValoStock_Part2", ADOTools.en_DataServerTypes.HanaDB) Then
                        adocn.Execute("DROP Function ""SYMETIX_fnDetailValoStock_Part2""")
                    End If

                    If ADOTools.TableExists(adocn, pComp.CompanyDB, "SYMETIX_STORE_CMUP", ADOTools.en_DataServerTypes.HanaDB) Then
                        ' Dropping STORE_CMUP, TMP_GLOBAL_CMUP and TMP_SNBATCH_CMUP discards
                        ' whatever rows they hold; they come back empty with their indexes.
                        adocn.Execute("DROP TABLE ""SYMETIX_STORE_CMUP""")
                    End If

                    If ADOTools.TableExists(adocn, pComp.CompanyDB, "TMP_GLOBAL_CMUP", ADOTools.en_DataServerTypes.HanaDB) Then
                        adocn.Execute("DROP TABLE ""TMP_GLOBAL_CMUP""")
                    End If

                    If ADOTools.TableExists(adocn, pComp.CompanyDB, "TMP_SNBATCH_CMUP", ADOTools.en_DataServerTypes.HanaDB) Then
                        adocn.Execute("DROP TABLE ""TMP_SNBATCH_CMUP""")
                    End If

                    If ADOTools.ViewExists(adocn, pComp.CompanyDB, "SYMETIX_vwSNOpenQty", ADOTools.en_DataServerTypes.HanaDB) Then
                        adocn.Execute("DROP VIEW ""SYMETIX_vwSNOpenQty""")
                    End If

                    If ADOTools.ViewExists(adocn, pComp.CompanyDB, "SYMETIX_vwStockEffectLines", ADOTools.en_DataServerTypes.HanaDB) Then
                        adocn.Execute("DROP VIEW ""SYMETIX_vwStockEffectLines""")
                    End If

                    If ADOTools.ViewExists(adocn, pComp.CompanyDB, "SYMETIX_vwTauxCharge", ADOTools.en_DataServerTypes.HanaDB) Then
                        adocn.Execute("DROP VIEW ""SYMETIX_vwTauxCharge""")
                    End If

                    If ADOTools.ViewExists(adocn, pComp.CompanyDB, "SYMETIX_vwDocExhangesDiff", ADOTools.en_DataServerTypes.HanaDB) Then
                        adocn.Execute("DROP VIEW ""SYMETIX_vwDocExhangesDiff""")
                    End If

                    If ADOTools.FunctionExists(adocn, pComp.CompanyDB, "SYMETIX_fnGetItemCMUPDetail_BySN", ADOTools.en_DataServerTypes.HanaDB) Then
                        adocn.Execute("DROP Function ""SYMETIX_fnGetItemCMUPDetail_BySN""")
                    End If

                    If ADOTools.ProcedureExists(adocn, pComp.CompanyDB, "SYMETIX_spCalcul_CMUP_BySN", ADOTools.en_DataServerTypes.HanaDB) Then
                        adocn.Execute("DROP PROCEDURE ""SYMETIX_spCalcul_CMUP_BySN""")
                    End If

                    If ADOTools.FunctionExists(adocn, pComp.CompanyDB, "SYMETIX_fnGetItemCMUPDate_BySN", ADOTools.en_DataServerTypes.HanaDB) Then
                        adocn.Execute("DROP Function ""SYMETIX_fnGetItemCMUPDate_BySN""")
                    End If

                    If ADOTools.FunctionExists(adocn, pComp.CompanyDB, "SYMETIX_fnGetItemsCMUPDate_BySN", ADOTools.en_DataServerTypes.HanaDB) Then
                        adocn.Execute("DROP Function ""SYMETIX_fnGetItemsCMUPDate_BySN""")
                    End If

                    If ADOTools.ProcedureExists(adocn, pComp.CompanyDB, "SYMETIX_spCalcAndGetItemCMUPDate_BySN", ADOTools.en_DataServerTypes.HanaDB) Then
                        adocn.Execute("DROP PROCEDURE ""SYMETIX_spCalcAndGetItemCMUPDate_BySN""")
                    End If

                    If ADOTools.ProcedureExists(adocn, pComp.CompanyDB, "SYMETIX_spPrepareItemCMUPDate_BySN", ADOTools.en_DataServerTypes.HanaDB) Then
                        adocn.Execute("DROP PROCEDURE ""SYMETIX_spPrepareItemCMUPDate_BySN""")
                    End If

                    If ADOTools.ProcedureExists(adocn, pComp.CompanyDB, "SYMETIX_APL_spDetectedStockMvt", ADOTools.en_DataServerTypes.HanaDB) Then
                        adocn.Execute("DROP PROCEDURE ""SYMETIX_APL_spDetectedStockMvt""")
                    End If

                End If

                'Creation des objects
                If Not ADOTools.ViewExists(adocn, pComp.CompanyDB, "SYMETIX_vwPDNOpenFreight", ADOTools.en_DataServerTypes.HanaDB) Then
                    adocn.Execute(My.Resources.CMUP_LOTSN_HANA_PROC._A_SYMETIX_vwPDNOpenFreight)
                End If

                If Not ADOTools.ViewExists(adocn, pComp.CompanyDB, "SYMETIX_vwDocLinesFreight", ADOTools.en_DataServerTypes.HanaDB) Then
                    adocn.Execute(My.Resources.CMUP_LOTSN_HANA_PROC.A_SYMETIX_vwDocLinesFreight)
                End If

                If Not ADOTools.FunctionExists(adocn, pComp.CompanyDB, "SYMETIX_fnDetailValoStock_Part1", ADOTools.en_DataServerTypes.HanaDB) Then
                    adocn.Execute(My.Resources.CMUP_LOTSN_HANA_PROC.B_SYMETIX_fnDetailValoStock_Part1)
                End If

                If Not ADOTools.FunctionExists(adocn, pComp.CompanyDB, "SYMETIX_fnDetailValoStock_Part2", ADOTools.en_DataServerTypes.HanaDB) Then
                    adocn.Execute(My.Resources.CMUP_LOTSN_HANA_PROC.C_SYMETIX_fnDetailValoStock_Part2)
                End If

                If Not ADOTools.TableExists(adocn, pComp.CompanyDB, "SYMETIX_STORE_CMUP", ADOTools.en_DataServerTypes.HanaDB) Then
                    ' Same rule as for the table and its indexes: the four indexes are created
                    ' only when SYMETIX_STORE_CMUP itself is created.
                    adocn.Execute(My.Resources.CMUP_LOTSN_HANA_PROC.D_SYMETIX_STORE_CMUP)
                    adocn.Execute(My.Resources.CMUP_LOTSN_HANA_PROC.D_IDX_Item)
                    adocn.Execute(My.Resources.CMUP_LOTSN_HANA_PROC.D_IDX_Methode)
                    adocn.Execute(My.Resources.CMUP_LOTSN_HANA_PROC.D_IDX_Row)
                    adocn.Execute(My.Resources.CMUP_LOTSN_HANA_PROC.D_IDX_SysNumber)
                End If

                ' Its three indexes are created only together with the table, as are the four of
                ' TMP_SNBATCH_CMUP below.
                If Not ADOTools.TableExists(adocn, pComp.CompanyDB, "TMP_GLOBAL_CMUP", ADOTools.en_DataServerTypes.HanaDB) Then
                    adocn.Execute(My.Resources.CMUP_LOTSN_HANA_PROC.E_TMP_GLOBAL_CMUP)
                    adocn.Execute(My.Resources.CMUP_LOTSN_HANA_PROC.E_IDX_MethTmp)
                    adocn.Execute(My.Resources.CMUP_LOTSN_HANA_PROC.E_IDX_RowTmp)
                    adocn.Execute(My.Resources.CMUP_LOTSN_HANA_PROC.E_IDX_ItemTmp)
                End If

                If Not ADOTools.TableExists(adocn, pComp.CompanyDB, "TMP_SNBATCH_CMUP", ADOTools.en_DataServerTypes.HanaDB) Then
                    adocn.Execute(My.Resources.CMUP_LOTSN_HANA_PROC.F_TMP_SNBATCH_CMUP)
                    adocn.Execute(My.Resources.CMUP_LOTSN_HANA_PROC.F_IDX_SNMethTmp)
                    adocn.Execute(My.Resources.CMUP_LOTSN_HANA_PROC.F_IDX_SNItemTmp)
                    adocn.Execute(My.Resources.CMUP_LOTSN_HANA_PROC.F_IDX_SNRowTmp)
                    adocn.Execute(My.Resources.CMUP_LOTSN_HANA_PROC.F_IDX_SNSysTmp)
                End If

                If Not ADOTools.ViewExists(adocn, pComp.CompanyDB, "SYMETIX_vwSNOpenQty", ADOTools.en_DataServerTypes.HanaDB) Then
                    adocn.Execute(My.Resources.CMUP_LOTSN_HANA_PROC.G_SYMETIX_vwSNOpenQty)
                End If

                If Not ADOTools.ViewExists(adocn, pComp.CompanyDB, "SYMETIX_vwStockEffectLines", ADOTools.en_DataServerTypes.HanaDB) Then
                    adocn.Execute(My.Resources.CMUP_LOTSN_HANA_PROC.H_SYMETIX_vwStockEffectLines)
                End If

                ' The view is built only when missing. Changing the load rate field on a later run
                ' therefore needs force rebuild, or the old view stays.
                If Not ADOTools.ViewExists(adocn, pComp.CompanyDB, "SYMETIX_vwTauxCharge", ADOTools.en_DataServerTypes.HanaDB) Then
                    ' An unchecked option or an empty field name runs the script unchanged.
                    If pForm.chInclTauxCharge.Checked = True AndAlso pForm.tZUDocCharge.Text <> "" Then
                        adocn.Execute(My.Resources.CMUP_LOTSN_HANA_PROC.I_SYMETIX_vwTauxCharge.Replace("0/*""U_TAUX_CHARGE""*/", """" & pForm.tZUDocCharge.Text.Replace("""", """""") & """"))
                    Else
                        adocn.Execute(My.Resources.CMUP_LOTSN_HANA_PROC.I_SYMETIX_vwTauxCharge)
                    End If
                End If

                If Not ADOTools.ViewExists(adocn, pComp.CompanyDB, "SYMETIX_vwDocExhangesDiff", ADOTools.en_DataServerTypes.HanaDB) Then
                    adocn.Execute(My.Resources.CMUP_LOTSN_HANA_PROC.J_SYMETIX_vwDocExhangesDiff)
                End If

                If Not ADOTools.FunctionExists(adocn, pComp.CompanyDB, "SYMETIX_fnGetItemCMUPDetail_BySN", ADOTools.en_DataServerTypes.HanaDB) Then
                    adocn.Execute(My.Resources.CMUP_LOTSN_HANA_PROC.V_SYMETIX_fnGetItemCMUPDetail_BySN)
                End If

                If Not ADOTools.ProcedureExists(adocn, pComp.CompanyDB, "SYMETIX_spCalcul_CMUP_BySN", ADOTools.en_DataServerTypes.HanaDB) Then
                    adocn.Execute(My.Resources.CMUP_LOTSN_HANA_PROC.W_SYMETIX_spCalcul_CMUP_BySN)
                End If

                If Not ADOTools.FunctionExists(adocn, pComp.CompanyDB, "SYMETIX_fnGetItemCMUPDate_BySN", ADOTools.en_DataServerTypes.HanaDB) Then
                    adocn.Execute(My.Resources.CMUP_LOTSN_HANA_PROC.X_SYMETIX_fnGetItemCMUPDate_BySN)
                End If

                If Not ADOTools.FunctionExists(adocn, pComp.CompanyDB, "SYMETIX_fnGetItemsCMUPDate_BySN", ADOTools.en_DataServerTypes.HanaDB) Then
                    adocn.Execute(My.Resources.CMUP_LOTSN_HANA_PROC.X_SYMETIX_fnGetItemsCMUPDate_BySN)
                End If

                If Not ADOTools.ProcedureExists(adocn, pComp.CompanyDB, "SYMETIX_spCalcAndGetItemCMUPDate_BySN", ADOTools.en_DataServerTypes.HanaDB) Then
                    adocn.Execute(My.Resources.CMUP_LOTSN_HANA_PROC.Y_SYMETIX_spCalcAndGetItemCMUPDate_BySN)
                End If

                If Not ADOTools.ProcedureExists(adocn, pComp.CompanyDB, "SYMETIX_spPrepareItemCMUPDate_BySN", ADOTools.en_DataServerTypes.HanaDB) Then
                    adocn.Execute(My.Resources.CMUP_LOTSN_HANA_PROC.Z_SYMETIX_spPrepareItemCMUPDate_BySN)
                End If

                If Not ADOTools.ProcedureExists(adocn, pComp.CompanyDB, "SYMETIX_APL_spDetectedStockMvt", ADOTools.en_DataServerTypes.HanaDB) Then
                    adocn.Execute(My.Resources.CMUP_LOTSN_HANA_PROC.I_SYMETIX_APL_spDetectedStockMvt)
                End If

                ' pMethodKey is put into the saved queries. Its segments are
                ' joined by // in a fixed order: warehouse, ordering, freight, costs, load
                ' rate, exchange difference, and then //SNDetails in batch mode. Example:
                ' empty warehouse, document order, freight only, price list mode gives
                ' WHS:ALL//ByDocOrder//InFret//Not_InCtsAdd//Not_InTauxCharge//Not_InExchDiff.
                pMethodKey &= IIf(pForm.tMagasin.Text = "", "WHS:ALL", "WHS:" & pForm.tMagasin.Text) & "//"
                ' pItemMeth is the readable French label built alongside the key. Only ticked
                ' options add a segment. Example: warehouse W01, document order and freight give
                ' Mag = W01/Ordre document/Fret. Key and label test whether tMagasin is empty,
                ' whereas the stored calls test chAllMag.
                pItemMeth = "Mag = " & IIf(pForm.tMagasin.Text = "", "Tous", pForm.tMagasin.Text)
                pMethodKey &= IIf(pForm.rbOrderBySysDate.Checked = True, "BySysDate", IIf(pForm.rbOrderByDocOrder.Checked = True, "ByDocOrder", "ByDocDate")) & "//"
                pItemMeth &= IIf(pForm.rbOrderBySysDate.Checked = True, "/Date système", IIf(pForm.rbOrderByDocOrder.Checked = True, "/Ordre document", "/Date comptable"))
                pMethodKey &= IIf(pForm.chInclFrets.Checked = True, "InFret", "Not_InFret") & "//"
                pItemMeth &= IIf(pForm.chInclFrets.Checked = True, "/Fret", "")
                pMethodKey &= IIf(pForm.chInclCtsAdd.Checked = True, "InCtsAdd", "Not_InCtsAdd") & "//"
                pItemMeth &= IIf(pForm.chInclCtsAdd.Checked = True, "/couts", "")
                pMethodKey &= IIf(pForm.chInclTauxCharge.Checked = True, "InTauxCharge", "Not_InTauxCharge") & "//"
                pItemMeth &= IIf(pForm.chInclTauxCharge.Checked = True, "/taux charge", "")
                pMethodKey &= IIf(pForm.chInclExchDiff.Checked = True, "InExchDiff", "Not_InExchDiff")
                pItemMeth &= IIf(pForm.chInclExchDiff.Checked = True, "/écart change", "")
                ' The suffix gives batch mode a different key from price list mode for the same
                ' options, so their saved queries do not share a key.
                pMethodKey &= IIf(pInstallSQL = True, "", "//SNDetails")

                ' Both labels embed pItemMeth and are cut to 100 characters when the formatted
                ' searches are registered. A shorter label is kept whole by Left.
                dashBoardPrecalc = IIf(pInstallSQL = True, "Etat de valorisation du stock à date", "Valorisation lots") & " (" & pItemMeth & ")"
                dashBoardTitle = IIf(pInstallSQL = True, "Détail valorisation article", "Détail valorisation lots") & " (" & pItemMeth & ")"

                ' Price list mode: a precalculation call is stored, then the per-item call for the
                ' price list row.
                If pInstallSQL = True Then
                    pSociete.UpdatePricesFromSQL = True

                    ' Arguments are empty item, warehouse (empty when all warehouses is ticked),
                    ' freight, costs, load rate, exchange difference, ordering, then 'N', 'N', -1.
                    ' Example, all warehouses, nothing included, document date order: CALL
                    ' "…_spPrepareItemCMUPDate_BySN" ('' ,'', 'N', 'N', 'N', 'N', 'N', 'N',
                    ' 'N',-1).
                    pSociete.SQL_Do_Precalcul = True
                    pSociete.SQL_Precalcul = "CALL ""SYMETIX_spPrepareItemCMUPDate_BySN"" ('' ,'" &
                                                IIf(pForm.chAllMag.Checked = True, "", StrClean(pForm.tMagasin.Text, False)) &
                                                "', '" &
                                                IIf(pForm.chInclFrets.Checked = True, "Y", "N") &
                                                "', '" &
                                                IIf(pForm.chInclCtsAdd.Checked = True, "Y", "N") &
                                                "', '" &
                                                IIf(pForm.chInclTauxCharge.Checked = True, "Y", "N") &
                                                "', '" &
                                                IIf(pForm.chInclExchDiff.Checked = True, "Y", "N") &
                                                "', '" &
                                                IIf(pForm.rbOrderBySysDate.Checked = True, "Y", IIf(pForm.rbOrderByDocOrder.Checked = True, "D", "N")) &
                                                "', 'N', 'N',-1)"
                    ' The row call keeps '$[ItemCode]' as literal text, passes now() as the date,
                    ' and ends with 'N', -1. Example, warehouse W, freight and costs, system date
                    ' order: ('$[ItemCode]' , now(), 'W', 'Y', 'Y', 'N', 'N', 'Y', 'N',-1).
                    pSociete.AddPriceList_FromSQL(SBOTools.GetSelect("SELECT TOP 1 ""ListName"" from OPLN"), "CALL ""SYMETIX_spCalcAndGetItemCMUPDate_BySN""('$[ItemCode]' , now(), '" &
                                                  IIf(pForm.chAllMag.Checked = True, "", StrClean(pForm.tMagasin.Text, False)) &
                                                  "', '" &
                                                  IIf(pForm.chInclFrets.Checked = True, "Y", "N") &
                                                  "', '" &
                                                  IIf(pForm.chInclCtsAdd.Checked = True, "Y", "N") &
                                                  "', '" &
                                                  IIf(pForm.chInclTauxCharge.Checked = True, "Y", "N") &
                                                  "', '" &
                                                  IIf(pForm.chInclExchDiff.Checked = True, "Y", "N") &
                                                  "', '" &
                                                  IIf(pForm.rbOrderBySysDate.Checked = True, "Y", IIf(pForm.rbOrderByDocOrder.Checked = True, "D", "N")) &
                                                  "', 'N',-1)")

                    ' The global query gets the cleaned method key in place of @Methode. Passing
                    ' chForceRebuild.Checked lets a rebuild also refresh a saved search that
                    ' already exists under the same title.
                    recSQL = My.Resources.CMUP_LOTSN_HANA_PROC.Z_UserQuerie_Globale.Replace("@Methode", StrClean(pMethodKey, False))
                    SBOTools.CheckFormatedSearch("SYMETIX_B1APL", Left(dashBoardPrecalc, 100), recSQL, Nothing, Nothing, "-1", Nothing, pForm.chForceRebuild.Checked)

                    ' Unlike the global query, @Methode is replaced here by an argument list
                    ' rather than the key. Example, all warehouses and nothing ticked with
                    ' document date order: '', 'N', 'N', 'N', 'N', 'N', 'N',-1. This detail search
                    ' is registered only in price list mode.
                    recSQL = My.Resources.CMUP_LOTSN_HANA_PROC.Z_UserQuerie_Detail.Replace("@Methode", "'" &
                                                IIf(pForm.chAllMag.Checked = True, "", StrClean(pForm.tMagasin.Text, False)) &
                                                "', '" &
                                                IIf(pForm.chInclFrets.Checked = True, "Y", "N") &
                                                "', '" &
                                                IIf(pForm.chInclCtsAdd.Checked = True, "Y", "N") &
                                                "', '" &
                                                IIf(pForm.chInclTauxCharge.Checked = True, "Y", "N") &
                                                "', '" &
                                                IIf(pForm.chInclExchDiff.Checked = True, "Y", "N") &
                                                "', '" &
                                                IIf(pForm.rbOrderBySysDate.Checked = True, "Y", IIf(pForm.rbOrderByDocOrder.Checked = True, "D", "N")) &
                                                "', 'N',-1")

                    SBOTools.CheckFormatedSearch("SYMETIX_B1APL", Left(dashBoardTitle, 100), recSQL, Nothing, Nothing, "-1", Nothing, pForm.chForceRebuild.Checked)

                Else
                    ' Batch mode fills the batch user field settings instead of a price list.
                    pSociete.UpdateZULots = True

                    pSociete.Lots_Do_Precalcul = True
                    ' Differs from the price list precalculation only in the ninth argument,
                    ' which is 'Y' here instead of 'N'. Example with all warehouses, freight
                    ' only and system date order: CALL "SYMETIX_spPrepareItemCMUPDate_BySN"
                    ' ('' ,'', 'Y', 'N', 'N', 'N', 'Y', 'N', 'Y',-1).
                    pSociete.Lots_Precalcul = "CALL ""SYMETIX_spPrepareItemCMUPDate_BySN"" ('' ,'" &
                                                IIf(pForm.chAllMag.Checked = True, "", StrClean(pForm.tMagasin.Text, False)) &
                                                "', '" &
                                                IIf(pForm.chInclFrets.Checked = True, "Y", "N") &
                                                "', '" &
                                                IIf(pForm.chInclCtsAdd.Checked = True, "Y", "N") &
                                                "', '" &
                                                IIf(pForm.chInclTauxCharge.Checked = True, "Y", "N") &
                                                "', '" &
                                                IIf(pForm.chInclExchDiff.Checked = True, "Y", "N") &
                                                "', '" &
                                                IIf(pForm.rbOrderBySysDate.Checked = True, "Y", IIf(pForm.rbOrderByDocOrder.Checked = True, "D", "N")) &
                                                "', 'N', 'Y',-1)"
                    ' The target is the first user-defined field on OBTN with TypeID 'B', read
                    ' from CUFD and prefixed with U_. The call differs from the price list row by
                    ' ending in 'Y' and an unquoted $[SysNumber]. Example, all warehouses,
                    ' freight, document order: ('$[ItemCode]' , now(), '', 'Y', 'N',  'N',
                    ' 'N','D', 'Y',$[SysNumber]).
                    pSociete.AddZULots(SBOTools.GetSelect("select TOP 1 'U_'||""AliasID"" from CUFD where ""TableID""='OBTN' and ""TypeID""='B'"), "CALL ""SYMETIX_spCalcAndGetItemCMUPDate_BySN""('$[ItemCode]' , now(), '" &
                                                  IIf(pForm.chAllMag.Checked = True, "", StrClean(pForm.tMagasin.Text, False)) &
                                                  "', '" &
                                                  IIf(pForm.chInclFrets.Checked = True, "Y", "N") &
                                                  "', '" &
                                                  IIf(pForm.chInclCtsAdd.Checked = True, "Y", "N") &
                                                  "',  '" &
                                                  IIf(pForm.chInclTauxCharge.Checked = True, "Y", "N") &
                                                  "', '" &
                                                  IIf(pForm.chInclExchDiff.Checked = True, "Y", "N") &
                                                  "','" &
                                                  IIf(pForm.rbOrderBySysDate.Checked = True, "Y", IIf(pForm.rbOrderByDocOrder.Checked = True, "D", "N")) &
                                                  "', 'Y',$[SysNumber])")

                    ' Uses the _BySN variant of the global query. Its key carries the //SNDetails
                    ' suffix.
                    recSQL = My.Resources.CMUP_LOTSN_HANA_PROC.Z_UserQuerie_Globale_BySN.Replace("@Methode", StrClean(pMethodKey, False))
                    SBOTools.CheckFormatedSearch("SYMETIX_B1APL", Left(dashBoardPrecalc, 100), recSQL, Nothing, Nothing, "-1", Nothing, pForm.chForceRebuild.Checked)

                End If

                ' The HANA form of the notification line uses CALL with unprefixed parameter names
                ' and a trailing semicolon. The MSSQL installers copy an EXEC with @ parameters
                ' instead.
                actQuery = "CALL ""SYMETIX_APL_spDetectedStockMvt"" (object_type,transaction_type,num_of_cols_in_key,list_of_key_cols_tab_del,list_of_cols_val_tab_del);"
                Clipboard.SetData(DataFormats.Text, actQuery)
                pMessage = "Installation effectuée." & vbCrLf & "Merci de bien vouloir coller le code suivant dans la procédure SBO_SP_TransactionNotification." & vbCrLf & actQuery & vbCrLf & "Ce code a été placé dans le presse papier."
                MsgBox(pMessage, MsgBoxStyle.Information)
            Else
                MsgBox("Installation annulée.", MsgBoxStyle.Information)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Installer for a non-HANA company paired with a HANA server. The calculation objects go to
    ''' the server database through adocnB1H, while the detection procedure goes to the company
    ''' database through adocn from the MSSQL script set. Stored strings start with S:, and no
    ''' formatted searches are registered.
    ''' </summary>
    Private Shared Sub InstallCMUP_LOTS_FOR_B1A(ByRef pSociete As B1PriceLists, pComp As SAPbobsCOM.Company, adocn As ADODB.Connection, pInstallSQL As Boolean)
        ' Refuses a HANA company, a server setting that is not activated, or a server type other
        ' than the exact text HANA.
        If pComp.DbServerType = SAPbobsCOM.BoDataServerTypes.dst_HANADB OrElse (B1AutoPriceLists_Tools.Settings(False).DBItem(pSociete.DBName).S_SERVEUR_Activated = False OrElse (B1AutoPriceLists_Tools.Settings(False).DBItem(pSociete.DBName).S_SERVEUR_Type <> "HANA")) Then
            MsgBox("Ce package est réservé à une installation de SAP MSSQL avec B1A. Impossible de l'installer.", vbOKOnly + MsgBoxStyle.Exclamation)
            Exit Sub
        Else
            ' Database name on the configured server; every existence check for the calculation
            ' objects runs against it rather than pComp.CompanyDB.
            Dim mDSB1H As String = B1AutoPriceLists_Tools.Settings(False).DBItem(pSociete.DBName).S_SERVEUR_DB
            Dim pForm As New FrmParamsCMUP
            Dim dashBoardTitle As String
            Dim dashBoardPrecalc As String
            Dim pItemMeth As String
            Dim actSQLQuery As String
            Dim pMethodKey As String = ""
            Dim adocnB1H As ADODB.Connection
            Dim pMessage As String

            pForm.chInclExchDiff.Visible = True
            pForm.chInclTauxCharge.Visible = True

            'Connections
            SBOTools.SBOcomp = pComp
            ' adocn is ByVal, so this reassignment affects only this method's copy; the caller's
            ' connection variable still refers to the connection it opened.
            adocn = B1AutoPriceLists_Tools.Settings(False).DBItem(pSociete.DBName).GetADOcnx(True)
            adocnB1H = B1AutoPriceLists_Tools.Settings(False).DBItem(pSociete.DBName).GetADOcnx(False)

            If pForm.ShowDialog() = Windows.Forms.DialogResult.OK Then
                'Suppression des objects éventuels
                If pForm.chForceRebuild.Checked = True Then
                    If ADOTools.ViewExists(adocnB1H, mDSB1H, "SYMETIX_vwPDNOpenFreight", ADOTools.en_DataServerTypes.HanaDB) Then
                        adocnB1H.Execute("DROP VIEW ""SYMETIX_vwPDNOpenFreight""")
                    End If

                    If ADOTools.ViewExists(adocnB1H, mDSB1H, "SYMETIX_vwDocLinesFreight", ADOTools.en_DataServerTypes.HanaDB) Then
                        adocnB1H.Execute("DROP VIEW ""SYMETIX_vwDocLinesFreight""")
                    End If

                    If ADOTools.FunctionExists(adocnB1H, mDSB1H, "SYMETIX_fnDetailValoStock_Part1", ADOTools.en_DataServerTypes.HanaDB) Then
                        adocnB1H.Execute("DROP Function ""SYMETIX_fnDetailValoStock_Part1""")
                    End If

                    If ADOTools.FunctionExists(adocnB1H, mDSB1H, "SYMETIX_fnDetailValoStock_Part2", ADOTools.en_DataServerTypes.HanaDB) Then
                        adocnB1H.Execute("DROP Function ""SYMETIX_fnDetailValoStock_Part2""")
                    End If

                    If ADOTools.TableExists(adocnB1H, mDSB1H, "SYMETIX_STORE_CMUP", ADOTools.en_DataServerTypes.HanaDB) Then
                        adocnB1H.Execute("DROP TABLE ""SYMETIX_STORE_CMUP""")
                    End If

                    If ADOTools.TableExists(adocnB1H, mDSB1H, "TMP_GLOBAL_CMUP", ADOTools.en_DataServerTypes.HanaDB) Then
                        adocnB1H.Execute("DROP TABLE ""TMP_GLOBAL_CMUP""")
                    End If

                    If ADOTools.TableExists(adocnB1H, mDSB1H, "TMP_SNBATCH_CMUP", ADOTools.en_DataServerTypes.HanaDB) Then
                        adocnB1H.Execute("DROP TABLE ""TMP_SNBATCH_CMUP""")
                    End If

                    If ADOTools.ViewExists(adocnB1H, mDSB1H, "SYMETIX_vwSNOpenQty", ADOTools.en_DataServerTypes.HanaDB) Then
                        adocnB1H.Execute("DROP VIEW ""SYMETIX_vwSNOpenQty""")
                    End If

                    If ADOTools.ViewExists(adocnB1H, mDSB1H, "SYMETIX_vwStockEffectLines", ADOTools.en_DataServerTypes.HanaDB) Then
                        adocnB1H.Execute("DROP VIEW ""SYMETIX_vwStockEffectLines""")
                    End If

                    If ADOTools.ViewExists(adocnB1H, mDSB1H, "SYMETIX_vwTauxCharge", ADOTools.en_DataServerTypes.HanaDB) Then
                        adocnB1H.Execute("DROP VIEW ""SYMETIX_vwTauxCharge""")
                    End If

                    If ADOTools.ViewExists(adocnB1H, mDSB1H, "SYMETIX_vwDocExhangesDiff", ADOTools.en_DataServerTypes.HanaDB) Then
                        adocnB1H.Execute("DROP VIEW ""SYMETIX_vwDocExhangesDiff""")
                    End If

                    If ADOTools.FunctionExists(adocnB1H, mDSB1H, "SYMETIX_fnGetItemCMUPDetail_BySN", ADOTools.en_DataServerTypes.HanaDB) Then
                        adocnB1H.Execute("DROP Function ""SYMETIX_fnGetItemCMUPDetail_BySN""")
                    End If

                    If ADOTools.ProcedureExists(adocnB1H, mDSB1H, "SYMETIX_spCalcul_CMUP_BySN", ADOTools.en_DataServerTypes.HanaDB) Then
                        adocnB1H.Execute("DROP PROCEDURE ""SYMETIX_spCalcul_CMUP_BySN""")
                    End If

                    If ADOTools.FunctionExists(adocnB1H, mDSB1H, "SYMETIX_fnGetItemCMUPDate_BySN", ADOTools.en_DataServerTypes.HanaDB) Then
                        adocnB1H.Execute("DROP Function ""SYMETIX_fnGetItemCMUPDate_BySN""")
                    End If

                    If ADOTools.FunctionExists(adocnB1H, mDSB1H, "SYMETIX_fnGetItemsCMUPDate_BySN", ADOTools.en_DataServerTypes.HanaDB) Then
                        adocnB1H.Execute("DROP Function ""SYMETIX_fnGetItemsCMUPDate_BySN""")
                    End If

                    If ADOTools.ProcedureExists(adocnB1H, mDSB1H, "SYMETIX_spCalcAndGetItemCMUPDate_BySN", ADOTools.en_DataServerTypes.HanaDB) Then
                        adocnB1H.Execute("DROP PROCEDURE ""SYMETIX_spCalcAndGetItemCMUPDate_BySN""")
                    End If

                    If ADOTools.ProcedureExists(adocnB1H, mDSB1H, "SYMETIX_spPrepareItemCMUPDate_BySN", ADOTools.en_DataServerTypes.HanaDB) Then
                        adocnB1H.Execute("DROP PROCEDURE ""SYMETIX_spPrepareItemCMUPDate_BySN""")
                    End If

                    ' The detection procedure lives in the company database, so it is checked with
                    ' the company name and the MSSQL server type.
                    If ADOTools.ProcedureExists(adocn, pComp.CompanyDB, "SYMETIX_APL_spDetectedStockMvt", ADOTools.en_DataServerTypes.MSSQL) Then
                        adocn.Execute("DROP PROCEDURE ""SYMETIX_APL_spDetectedStockMvt """)
                    End If

                End If

                'Creation des objects
                If Not ADOTools.ViewExists(adocnB1H, mDSB1H, "SYMETIX_vwPDNOpenFreight", ADOTools.en_DataServerTypes.HanaDB) Then
                    adocnB1H.Execute(My.Resources.CMUP_LOTSN_HANA_PROC._A_SYMETIX_vwPDNOpenFreight)
                End If

                If Not ADOTools.ViewExists(adocnB1H, mDSB1H, "SYMETIX_vwDocLinesFreight", ADOTools.en_DataServerTypes.HanaDB) Then
                    adocnB1H.Execute(My.Resources.CMUP_LOTSN_HANA_PROC.A_SYMETIX_vwDocLinesFreight)
                End If

                If Not ADOTools.FunctionExists(adocnB1H, mDSB1H, "SYMETIX_fnDetailValoStock_Part1", ADOTools.en_DataServerTypes.HanaDB) Then
                    adocnB1H.Execute(My.Resources.CMUP_LOTSN_HANA_PROC.B_SYMETIX_fnDetailValoStock_Part1)
                End If

                If Not ADOTools.FunctionExists(adocnB1H, mDSB1H, "SYMETIX_fnDetailValoStock_Part2", ADOTools.en_DataServerTypes.HanaDB) Then
                    adocnB1H.Execute(My.Resources.CMUP_LOTSN_HANA_PROC.C_SYMETIX_fnDetailValoStock_Part2)
                End If

                If Not ADOTools.TableExists(adocnB1H, mDSB1H, "SYMETIX_STORE_CMUP", ADOTools.en_DataServerTypes.HanaDB) Then
                    adocnB1H.Execute(My.Resources.CMUP_LOTSN_HANA_PROC.D_SYMETIX_STORE_CMUP)
                    adocnB1H.Execute(My.Resources.CMUP_LOTSN_HANA_PROC.D_IDX_Item)
                    adocnB1H.Execute(My.Resources.CMUP_LOTSN_HANA_PROC.D_IDX_Methode)
                    adocnB1H.Execute(My.Resources.CMUP_LOTSN_HANA_PROC.D_IDX_Row)
                    adocnB1H.Execute(My.Resources.CMUP_LOTSN_HANA_PROC.D_IDX_SysNumber)
                End If

                If Not ADOTools.TableExists(adocnB1H, mDSB1H, "TMP_GLOBAL_CMUP", ADOTools.en_DataServerTypes.HanaDB) Then
                    adocnB1H.Execute(My.Resources.CMUP_LOTSN_HANA_PROC.E_TMP_GLOBAL_CMUP)
                    adocnB1H.Execute(My.Resources.CMUP_LOTSN_HANA_PROC.E_IDX_MethTmp)
                    adocnB1H.Execute(My.Resources.CMUP_LOTSN_HANA_PROC.E_IDX_RowTmp)
                    adocnB1H.Execute(My.Resources.CMUP_LOTSN_HANA_PROC.E_IDX_ItemTmp)
                End If

                If Not ADOTools.TableExists(adocnB1H, mDSB1H, "TMP_SNBATCH_CMUP", ADOTools.en_DataServerTypes.HanaDB) Then
                    adocnB1H.Execute(My.Resources.CMUP_LOTSN_HANA_PROC.F_TMP_SNBATCH_CMUP)
                    adocnB1H.Execute(My.Resources.CMUP_LOTSN_HANA_PROC.F_IDX_SNMethTmp)
                    adocnB1H.Execute(My.Resources.CMUP_LOTSN_HANA_PROC.F_IDX_SNItemTmp)
                    adocnB1H.Execute(My.Resources.CMUP_LOTSN_HANA_PROC.F_IDX_SNRowTmp)
                    adocnB1H.Execute(My.Resources.CMUP_LOTSN_HANA_PROC.F_IDX_SNSysTmp)
                End If

                If Not ADOTools.ViewExists(adocnB1H, mDSB1H, "SYMETIX_vwSNOpenQty", ADOTools.en_DataServerTypes.HanaDB) Then
                    adocnB1H.Execute(My.Resources.CMUP_LOTSN_HANA_PROC.G_SYMETIX_vwSNOpenQty)
                End If

                If Not ADOTools.ViewExists(adocnB1H, mDSB1H, "SYMETIX_vwStockEffectLines", ADOTools.en_DataServerTypes.HanaDB) Then
                    adocnB1H.Execute(My.Resources.CMUP_LOTSN_HANA_PROC.H_SYMETIX_vwStockEffectLines)
                End If

                If Not ADOTools.ViewExists(adocnB1H, mDSB1H, "SYMETIX_vwTauxCharge", ADOTools.en_DataServerTypes.HanaDB) Then
                    If pForm.chInclTauxCharge.Checked = True AndAlso pForm.tZUDocCharge.Text <> "" Then
                        adocnB1H.Execute(My.Resources.CMUP_LOTSN_HANA_PROC.I_SYMETIX_vwTauxCharge.Replace("0/*""U_TAUX_CHARGE""*/", """" & pForm.tZUDocCharge.Text.Replace("""", """""") & """"))
                    Else
                        adocnB1H.Execute(My.Resources.CMUP_LOTSN_HANA_PROC.I_SYMETIX_vwTauxCharge)
                    End If
                End If

                If Not ADOTools.ViewExists(adocnB1H, mDSB1H, "SYMETIX_vwDocExhangesDiff", ADOTools.en_DataServerTypes.HanaDB) Then
                    adocnB1H.Execute(My.Resources.CMUP_LOTSN_HANA_PROC.J_SYMETIX_vwDocExhangesDiff)
                End If

                If Not ADOTools.FunctionExists(adocnB1H, mDSB1H, "SYMETIX_fnGetItemCMUPDetail_BySN", ADOTools.en_DataServerTypes.HanaDB) Then
                    adocnB1H.Execute(My.Resources.CMUP_LOTSN_HANA_PROC.V_SYMETIX_fnGetItemCMUPDetail_BySN)
                End If

                If Not ADOTools.ProcedureExists(adocnB1H, mDSB1H, "SYMETIX_spCalcul_CMUP_BySN", ADOTools.en_DataServerTypes.HanaDB) Then
                    adocnB1H.Execute(My.Resources.CMUP_LOTSN_HANA_PROC.W_SYMETIX_spCalcul_CMUP_BySN)
                End If

                If Not ADOTools.FunctionExists(adocnB1H, mDSB1H, "SYMETIX_fnGetItemCMUPDate_BySN", ADOTools.en_DataServerTypes.HanaDB) Then
                    adocnB1H.Execute(My.Resources.CMUP_LOTSN_HANA_PROC.X_SYMETIX_fnGetItemCMUPDate_BySN)
                End If

                If Not ADOTools.FunctionExists(adocnB1H, mDSB1H, "SYMETIX_fnGetItemsCMUPDate_BySN", ADOTools.en_DataServerTypes.HanaDB) Then
                    adocnB1H.Execute(My.Resources.CMUP_LOTSN_HANA_PROC.X_SYMETIX_fnGetItemsCMUPDate_BySN)
                End If

                If Not ADOTools.ProcedureExists(adocnB1H, mDSB1H, "SYMETIX_spCalcAndGetItemCMUPDate_BySN", ADOTools.en_DataServerTypes.HanaDB) Then
                    adocnB1H.Execute(My.Resources.CMUP_LOTSN_HANA_PROC.Y_SYMETIX_spCalcAndGetItemCMUPDate_BySN)
                End If

                If Not ADOTools.ProcedureExists(adocnB1H, mDSB1H, "SYMETIX_spPrepareItemCMUPDate_BySN", ADOTools.en_DataServerTypes.HanaDB) Then
                    ' Uses the _B1A variant of the prepare procedure script rather than the one
                    ' the HANA installer runs.
                    adocnB1H.Execute(My.Resources.CMUP_LOTSN_HANA_PROC.Z_SYMETIX_spPrepareItemCMUPDate_BySN_B1A)
                End If

                ' Uses the MSSQL script, because the transaction notification that calls it
                ' belongs to the company database.
                If Not ADOTools.ProcedureExists(adocn, pComp.CompanyDB, "SYMETIX_APL_spDetectedStockMvt", ADOTools.en_DataServerTypes.MSSQL) Then
                    adocn.Execute(My.Resources.CMUP_MSSQL_PROC.I_SYMETIX_APL_spDetectedStockMvt)
                End If

                ' The key is built exactly as in the HANA installer. In the label, though, the
                ' third ordering case reads /Date système, so the document date and system date
                ' choices share one label while their keys differ.
                pMethodKey &= IIf(pForm.tMagasin.Text = "", "WHS:ALL", "WHS:" & pForm.tMagasin.Text) & "//"
                pItemMeth = "Mag = " & IIf(pForm.tMagasin.Text = "", "Tous", pForm.tMagasin.Text)
                pMethodKey &= IIf(pForm.rbOrderBySysDate.Checked = True, "BySysDate", IIf(pForm.rbOrderByDocOrder.Checked = True, "ByDocOrder", "ByDocDate")) & "//"
                pItemMeth &= IIf(pForm.rbOrderBySysDate.Checked = True, "/Date système", IIf(pForm.rbOrderByDocOrder.Checked = True, "/Ordre document", "/Date système"))
                pMethodKey &= IIf(pForm.chInclFrets.Checked = True, "InFret", "Not_InFret") & "//"
                pItemMeth &= IIf(pForm.chInclFrets.Checked = True, "/Fret", "")
                pMethodKey &= IIf(pForm.chInclCtsAdd.Checked = True, "InCtsAdd", "Not_InCtsAdd") & "//"
                pItemMeth &= IIf(pForm.chInclCtsAdd.Checked = True, "/couts", "")

                pMethodKey &= IIf(pForm.chInclTauxCharge.Checked = True, "InTauxCharge", "Not_InTauxCharge") & "//"
                pItemMeth &= IIf(pForm.chInclTauxCharge.Checked = True, "/taux charge", "")
                pMethodKey &= IIf(pForm.chInclExchDiff.Checked = True, "InExchDiff", "Not_InExchDiff")
                pItemMeth &= IIf(pForm.chInclExchDiff.Checked = True, "/écart change", "")
                pMethodKey &= IIf(pInstallSQL = True, "", "//SNDetails")

                dashBoardPrecalc = IIf(pInstallSQL = True, "Valorisation article", "Valorisation lots") & " (" & pItemMeth & ")"
                dashBoardTitle = IIf(pInstallSQL = True, "Détail valorisation article", "Détail valorisation lots") & " (" & pItemMeth & ")"

                ' Both strings put S: ahead of the same CALL text the HANA installer stores for
                ' the matching options.
                If pInstallSQL = True Then
                    pSociete.UpdatePricesFromSQL = True

                    pSociete.SQL_Do_Precalcul = True
                    ' The arguments follow the same order as the HANA precalculation: empty item,
                    ' warehouse, freight, costs, load rate, exchange difference, ordering, 'N',
                    ' 'N', -1.
                    pSociete.SQL_Precalcul = "S:CALL ""SYMETIX_spPrepareItemCMUPDate_BySN"" ('' ,'" &
                                                IIf(pForm.chAllMag.Checked = True, "", StrClean(pForm.tMagasin.Text, False)) &
                                                "', '" &
                                                IIf(pForm.chInclFrets.Checked = True, "Y", "N") &
                                                "', '" &
                                                IIf(pForm.chInclCtsAdd.Checked = True, "Y", "N") &
                                                "', '" &
                                                IIf(pForm.chInclTauxCharge.Checked = True, "Y", "N") &
                                                "', '" &
                                                IIf(pForm.chInclExchDiff.Checked = True, "Y", "N") &
                                                "', '" &
                                                IIf(pForm.rbOrderBySysDate.Checked = True, "Y", IIf(pForm.rbOrderByDocOrder.Checked = True, "D", "N")) &
                                                "', 'N', 'N',-1)"
                    ' The row target still comes from GetSelect through the company set in
                    ' SBOTools.SBOcomp, and the CALL keeps '$[ItemCode]' as literal text.
                    pSociete.AddPriceList_FromSQL(SBOTools.GetSelect("SELECT TOP 1 ""ListName"" from OPLN"), "S:CALL ""SYMETIX_spCalcAndGetItemCMUPDate_BySN""('$[ItemCode]' , now(), '" &
                                                  IIf(pForm.chAllMag.Checked = True, "", StrClean(pForm.tMagasin.Text, False)) &
                                                  "', '" &
                                                  IIf(pForm.chInclFrets.Checked = True, "Y", "N") &
                                                  "', '" &
                                                  IIf(pForm.chInclCtsAdd.Checked = True, "Y", "N") &
                                                  "', '" &
                                                  IIf(pForm.chInclTauxCharge.Checked = True, "Y", "N") &
                                                  "', '" &
                                                  IIf(pForm.chInclExchDiff.Checked = True, "Y", "N") &
                                                  "', '" &
                                                  IIf(pForm.rbOrderBySysDate.Checked = True, "Y", IIf(pForm.rbOrderByDocOrder.Checked = True, "D", "N")) &
                                                  "', 'N',-1)")

                Else
                    ' Batch mode here also ends the row call with 'Y' and $[SysNumber]; only the
                    ' S: prefix sets it apart from the HANA installer's string.
                    pSociete.UpdateZULots = True

                    pSociete.Lots_Do_Precalcul = True
                    ' The ninth argument is 'Y' here, as in the HANA batch precalculation; the
                    ' price list precalculation above passes 'N' instead.
                    pSociete.Lots_Precalcul = "S:CALL ""SYMETIX_spPrepareItemCMUPDate_BySN"" ('' ,'" &
                                                IIf(pForm.chAllMag.Checked = True, "", StrClean(pForm.tMagasin.Text, False)) &
                                                "', '" &
                                                IIf(pForm.chInclFrets.Checked = True, "Y", "N") &
                                                "', '" &
                                                IIf(pForm.chInclCtsAdd.Checked = True, "Y", "N") &
                                                "', '" &
                                                IIf(pForm.chInclTauxCharge.Checked = True, "Y", "N") &
                                                "', '" &
                                                IIf(pForm.chInclExchDiff.Checked = True, "Y", "N") &
                                                "', '" &
                                                IIf(pForm.rbOrderBySysDate.Checked = True, "Y", IIf(pForm.rbOrderByDocOrder.Checked = True, "D", "N")) &
                                                "', 'N', 'Y',-1)"
                    pSociete.AddZULots(SBOTools.GetSelect("select TOP 1 'U_'||""AliasID"" from CUFD where ""TableID""='OBTN' and ""TypeID""='B'"), "S:CALL ""SYMETIX_spCalcAndGetItemCMUPDate_BySN""('$[ItemCode]' , now(), '" &
                                                  IIf(pForm.chAllMag.Checked = True, "", StrClean(pForm.tMagasin.Text, False)) &
                                                  "', '" &
                                                  IIf(pForm.chInclFrets.Checked = True, "Y", "N") &
                                                  "', '" &
                                                  IIf(pForm.chInclCtsAdd.Checked = True, "Y", "N") &
                                                  "',  '" &
                                                  IIf(pForm.chInclTauxCharge.Checked = True, "Y", "N") &
                                                  "', '" &
                                                  IIf(pForm.chInclExchDiff.Checked = True, "Y", "N") &
                                                  "','" &
                                                  IIf(pForm.rbOrderBySysDate.Checked = True, "Y", IIf(pForm.rbOrderByDocOrder.Checked = True, "D", "N")) &
                                                  "', 'Y',$[SysNumber])")

                End If

                ' EXEC with @ parameters, because this line is pasted into the company database's
                ' notification procedure, where the detection procedure was created.
                actSQLQuery = "EXEC SYMETIX_APL_spDetectedStockMvt @object_type , @transaction_type ,@num_of_cols_in_key ,@list_of_key_cols_tab_del ,@list_of_cols_val_tab_del"
                Clipboard.SetData(DataFormats.Text, actSQLQuery)
                pMessage = "Installation effectuée." & vbCrLf & "Merci de bien vouloir coller le code suivant dans la procédure SBO_SP_TransactionNotification." & vbCrLf & actSQLQuery & vbCrLf & "Ce code a été placé dans le presse papier."
                MsgBox(pMessage, MsgBoxStyle.Information)
            Else
                ' Cancelling leaves both databases and pSociete untouched.
                MsgBox("Installation annulée.", MsgBoxStyle.Information)
            End If
        End If
    End Sub

End Class
