' Installs and queries the standard DEEE and SORECOP parameter tables in an SAP Business One
' company, holds shared constant sets for menus, forms and object types, and synchronises files
' between a shared directory and a local one. The install routines load user-table metadata, add a
' tax tag to the OEXD expenses table, then fill each user table from a tab-separated file beside
' the executable, but only when that table is empty. The price functions read the table row an
' item points to and turn it into a unit or total amount, and GetFretCode finds the expense code
' tagged with the same name. UpdateSharedDirectory backs up and refreshes the shared directory
' when the stored version allows it, and UpdateLocalDirectory copies changed shared files into the
' local directory.
Imports SAPbouiCOM
Imports SAPbobsCOM
Imports IXVINOR_ClassLib.Ecotaxe
Imports IXVINOR_ClassLib.Objets
Imports System.IO

Partial Public Class SBOTools

#Region "Role & Task Related"

#Region "ParamsStdO1"

	Partial Public Class ParamsStdO1

		''' <summary>
		''' Member names are stored as text: GetFretCode compares pType.ToString with
		''' OEXD.U_OPT1_TAX, the field the install routines fill with "DEEE" and "SORECOP".
		''' </summary>
		Public Enum en_ParamStdO1Type
			DEEE
			SORECOP
		End Enum

#Region "DEEE_SORECOP"

		''' <summary> Verifie l'installation du paramétrage standard de la DEEE </summary>
		''' <param name="pPromptforSelection"> Demande à l'utilisateur s'il souhaite installer Ecotaxe, DEEE_SORECOP ou rien du tout </param>
		''' <returns> TRUE si l'installation a eu lieu </returns>
		''' <remarks>  </remarks>
		Public Shared Function CheckInstall_DEEESORECOP_OR_ECOTAXEV2(pPromptforSelection As Boolean, pmodeInstal As clsEcotaxe.en_EcotaxeManagement, Optional pForceInstall As Boolean = False) As Boolean

			' When pPromptforSelection is False, pmodeInstal decides what is installed. Otherwise
			' the company's current mode is read, and the user is prompted only if that mode is
			' not Ecotaxe_UDO. If the prompt throws, the mode read from the company is kept.
			Dim enMngmt As clsEcotaxe.en_EcotaxeManagement = pmodeInstal

			If pPromptforSelection Then
				enMngmt = clsEcotaxe.GetEcotaxeManagementInCompany(SBOcomp)
				If enMngmt <> clsEcotaxe.en_EcotaxeManagement.Ecotaxe_UDO Then
					Try
						enMngmt = clsEcotaxe.PromptEcotaxeManagement(SBOcomp.CompanyDB)
					Catch ex As Exception

					End Try
				End If
			End If

			' The result is True if any install step reports work done. A mode other than the two
			' handled cases installs nothing and returns False. VB's Or evaluates both operands,
			' so each check still runs after an earlier one has returned True.
			CheckInstall_DEEESORECOP_OR_ECOTAXEV2 = False
			Select Case enMngmt
				Case clsEcotaxe.en_EcotaxeManagement.Ecotaxe_UDO
					CheckInstall_DEEESORECOP_OR_ECOTAXEV2 = CheckInstall_DEEESORECOP_OR_ECOTAXEV2 Or clsEcotaxe.CheckInstall(pForceInstall, False)
				Case clsEcotaxe.en_EcotaxeManagement.DEEE_SORECOP_UDT
					CheckInstall_DEEESORECOP_OR_ECOTAXEV2 = CheckInstall_DEEESORECOP_OR_ECOTAXEV2 Or CheckInstallDEEE()
					CheckInstall_DEEESORECOP_OR_ECOTAXEV2 = CheckInstall_DEEESORECOP_OR_ECOTAXEV2 Or CheckInstallSORECOP()
			End Select

		End Function

		Public Shared Function CheckInstallDEEE() As Boolean

			' The function returns True if the metadata step, the valid-value step or the table
			' seeding reports that it did something.
			CheckInstallDEEE = False

			Try
				Dim oUserTable_DEEE As UserTable
				Dim l_int_Count As Integer

				'-- Verification de la licence (que le client utilise bien l'option concernée )
				CheckInstallDEEE = CheckInstall(My.Application.Info.DirectoryPath & "\ParamsStdO1_DEEE.o1umd", True, False, False, False, Nothing, Nothing)

				'-- Paramétrage des champs utilisateurs nécessaires au fonctionnement
				CheckInstallDEEE = CheckInstallDEEE Or DI.UserFields.AddValidValue("OEXD", "OPT1_TAX", "DEEE", "DEEE")

				' Rows are seeded only while @OPT1_DEEE is empty, so running this again never adds
				' the CSV rows twice.
				l_int_Count = GetSelect("SELECT COUNT(""Code"") FROM ""@OPT1_DEEE""")
				If l_int_Count = 0 Then

					oUserTable_DEEE = SBOcomp.UserTables.Item("OPT1_DEEE")

					' The seed file is tab-separated, with nine columns per row in the order
					' assigned below.
					Dim l_str_CSV_DEEE As String = FileRead(My.Application.Info.DirectoryPath & "\ParamsStdO1_DEEE.csv", False, True, Nothing, True)
					Dim l_StringReader As New System.IO.StringReader(l_str_CSV_DEEE)
					Dim Ligne As String

					' The first ReadLine drops the header row. The second ReadLine fetches the
					' first data row.
					Ligne = l_StringReader.ReadLine()
					Ligne = l_StringReader.ReadLine()

					Dim l_str_Tab_Ligne As String() = Ligne.Split(vbTab)

					' The loop stops at the first empty line or at the end of the text. Any data
					' after a blank line is ignored.
					Do Until Ligne = ""

						' The same UserTable object is reused for every row. Each Add inserts the
						' values currently set, and the next row overwrites them. A row with fewer
						' than nine columns raises an index error, which the Catch below rewraps.
						oUserTable_DEEE.Code = l_str_Tab_Ligne(0)
						oUserTable_DEEE.Name = l_str_Tab_Ligne(1)
						oUserTable_DEEE.UserFields.Fields.Item("U_Description").Value = l_str_Tab_Ligne(2)
						oUserTable_DEEE.UserFields.Fields.Item("U_PallierBas").Value = l_str_Tab_Ligne(3)
						oUserTable_DEEE.UserFields.Fields.Item("U_PallierHaut").Value = l_str_Tab_Ligne(4)
						oUserTable_DEEE.UserFields.Fields.Item("U_TypePrix").Value = l_str_Tab_Ligne(5)
						oUserTable_DEEE.UserFields.Fields.Item("U_MontantS").Value = l_str_Tab_Ligne(6)
						oUserTable_DEEE.UserFields.Fields.Item("U_Categorie").Value = l_str_Tab_Ligne(7)
						oUserTable_DEEE.UserFields.Fields.Item("U_Flux").Value = l_str_Tab_Ligne(8)

						' A non-zero return from Add means the insert failed. The COM object is
						' released before throwing, and the message carries the raw line and the
						' DI error text.
						If oUserTable_DEEE.Add() <> 0 Then
							SBOTools.ReleaseComObject(oUserTable_DEEE)
							Throw New Exception("Erreur lors de l'ajout de la ligne suivante dans la table 'OPT1_DEEE' : '" & Ligne & "'" & Chr(13) & Chr(10) & "Avec le message suivant : " & SBOcomp.GetLastErrorDescription())
						End If

						Ligne = l_StringReader.ReadLine()
						If Ligne Is Nothing Then Exit Do
						l_str_Tab_Ligne = Ligne.Split(vbTab)
					Loop
					SBOTools.ReleaseComObject(oUserTable_DEEE)

					CheckInstallDEEE = True

				End If
			Catch ex As Exception
				' All failures, including the row error raised above, are rewrapped with the
				' original exception kept as InnerException.
				Throw New Exception("Erreur lors de l'installation du paramétrage standard ZalteRen de la DEEE via le message suivant : " & ex.Message, ex)
			End Try

		End Function

		''' <summary> Recupere le code frais a utiliser pour la gestion de la DEEE </summary>
		''' <param name="pType"></param>
		''' <returns> Le code du frais a utiliser </returns>
		''' <remarks></remarks>
		Public Shared Function GetFretCode(pType As en_ParamStdO1Type) As Integer
			' Returns ExpnsCode from the first OEXD row whose U_OPT1_TAX equals the enum name, for
			' example 'DEEE'.
			Return GetSelect("SELECT TOP 1 ""ExpnsCode"" FROM ""OEXD"" WHERE ""U_OPT1_TAX"" = '" & pType.ToString & "'")
		End Function

		''' <summary> Renvoi le montant unitaire de la DEEE pour un article </summary>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Shared Function GetDEEEPriceForItm(ByVal pItemCode As String) As Double
			Dim l_str_sql As String

			' A 'Fixe' price type returns U_MontantS as is. Any other type multiplies U_MontantS
			' by the item's BWeight1, so 0.5 with a weight of 3 gives 1.5. Because of the LEFT
			' JOIN, an item with no DEEE row still yields a row. UNION ALL SELECT 0 ensures that
			' an unknown item code yields 0.
			l_str_sql = "SELECT CASE WHEN ""deee"".""U_TypePrix"" = 'Fixe' THEN CAST(COALESCE(""deee"".""U_MontantS"", 0) AS DECIMAL(19, 6)) ELSE ""deee"".""U_MontantS"" * ""art"".""BWeight1"" END  " & _
					"FROM ""OITM"" ""art"" LEFT JOIN ""@OPT1_DEEE"" ""deee"" ON ""deee"".""Code"" = ""art"".""U_OPT1_DEEE"" " & _
					"WHERE ""art"".""ItemCode"" = '" & StrClean(pItemCode, False) & "' " & _
					"UNION ALL SELECT 0"

			' On HANA, a SELECT without a table needs FROM DUMMY, the single-row system table.
			' This clause completes the fallback SELECT 0.
			If IsB1HVersion Then
				l_str_sql &= " FROM DUMMY"
			End If

			Return xVal(GetSelect(l_str_sql))
		End Function

		''' <summary> Renvoi le montant totale de la DEEE d'un article selon la quantité de celui-ci  </summary>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Shared Function GetDEEEAmountForItm(ByVal pItemCode As String, ByVal pQuantity As Double) As Double
			' Math.Round uses banker's rounding by default. A price of 0.0625 with quantity 2
			' gives 0.125, which rounds to 0.12, not 0.13.
			Return Math.Round(GetDEEEPriceForItm(pItemCode) * pQuantity, 2)
		End Function

#End Region

#Region "SORECOP"

		Public Shared Function CheckInstallSORECOP() As Boolean

			CheckInstallSORECOP = False

			Try
				Dim oUserTable_SORECOP As UserTable
				Dim l_int_Count As Integer

				'-- Verification de la licence (que le client utilise bien l'option concernée )
				CheckInstallSORECOP = CheckInstall(My.Application.Info.DirectoryPath & "\ParamsStdO1_SORECOP.o1umd", True, False, False, False, Nothing, Nothing)

				'-- Paramétrage des champs utilisateurs nécessaires au fonctionnement
				CheckInstallSORECOP = CheckInstallSORECOP Or DI.UserFields.AddValidValue("OEXD", "OPT1_TAX", "SORECOP", "SORECOP")

				' Seeding happens only while @OPT1_SORECOP has no rows, which keeps reruns from
				' inserting duplicates.
				l_int_Count = GetSelect("SELECT COUNT(""Code"") FROM ""@OPT1_SORECOP""")
				If l_int_Count = 0 Then

					oUserTable_SORECOP = SBOcomp.UserTables.Item("OPT1_SORECOP")

					Dim l_str_CSV_SORECOP As String = FileRead(My.Application.Info.DirectoryPath & "\ParamsStdO1_SORECOP.csv", False, True, Nothing, True)
					Dim l_StringReader As New System.IO.StringReader(l_str_CSV_SORECOP)
					Dim Ligne As String

					Ligne = l_StringReader.ReadLine()
					Ligne = l_StringReader.ReadLine()

					Dim l_str_Tab_Ligne As String() = Ligne.Split(vbTab)

					Do Until Ligne = ""

						oUserTable_SORECOP.Code = l_str_Tab_Ligne(0)
						oUserTable_SORECOP.Name = l_str_Tab_Ligne(1)
						oUserTable_SORECOP.UserFields.Fields.Item("U_Description").Value = l_str_Tab_Ligne(2)
						oUserTable_SORECOP.UserFields.Fields.Item("U_PallierBas").Value = l_str_Tab_Ligne(3)
						oUserTable_SORECOP.UserFields.Fields.Item("U_PallierHaut").Value = l_str_Tab_Ligne(4)
						oUserTable_SORECOP.UserFields.Fields.Item("U_TypePrix").Value = l_str_Tab_Ligne(5)
						' A row with fewer than seven tab-separated columns fails here with an
						' index error, which the outer Catch rewraps.
						oUserTable_SORECOP.UserFields.Fields.Item("U_MontantS").Value = l_str_Tab_Ligne(6)

						If oUserTable_SORECOP.Add() <> 0 Then
							SBOTools.ReleaseComObject(oUserTable_SORECOP)
							Throw New Exception("Erreur lors de l'ajout de la ligne suivante dans la table 'OPT1_SORECOP' : '" & Ligne & "'" & Chr(13) & Chr(10) & "Avec le message suivant : " & SBOcomp.GetLastErrorDescription())
						End If

						Ligne = l_StringReader.ReadLine()
						If Ligne Is Nothing Then Exit Do
						l_str_Tab_Ligne = Ligne.Split(vbTab)
					Loop
					SBOTools.ReleaseComObject(oUserTable_SORECOP)

					CheckInstallSORECOP = True

				End If
			Catch ex As Exception
				Throw New Exception("Erreur lors de l'installation du paramétrage standard ZalteRen de la SORECOP via le message suivant : " & ex.Message, ex)
			End Try

		End Function

		''' <summary> Renvoi le montant unitaire de la sorecop pour un article </summary>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Shared Function GetSORECOPPriceForItm(ByVal pItemCode As String) As Double
			Dim l_str_sql As String

			' Non-fixed prices scale by the item's U_OPT1_CAP_STOCKAGE instead of its weight. For
			' example, 0.2 with a capacity of 64 gives 12.8. The fallback 0 row works as in
			' GetDEEEPriceForItm.
			l_str_sql = "SELECT CASE WHEN ""sorecop"".""U_TypePrix"" = 'Fixe' THEN CAST(COALESCE(""sorecop"".""U_MontantS"", 0) AS DECIMAL(19, 6)) ELSE ""sorecop"".""U_MontantS"" * ""art"".""U_OPT1_CAP_STOCKAGE"" END  " & _
					"FROM ""OITM"" ""art"" LEFT JOIN ""@OPT1_SORECOP"" ""sorecop"" ON ""sorecop"".""Code"" = ""art"".""U_OPT1_SORECOP"" " & _
					"WHERE ""art"".""ItemCode"" = '" & StrClean(pItemCode, False) & "' " & _
					"UNION ALL SELECT 0"

			If IsB1HVersion Then
				l_str_sql &= " FROM DUMMY"
			End If

			Return xVal(GetSelect(l_str_sql))
		End Function

		''' <summary> Renvoi le montant totale de la SORECOP d'un article selon la quantité de celui-ci  </summary>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Shared Function GetSORECOPAmountForItm(ByVal pItemCode As String, ByVal pQuantity As Double) As Double
			' Rounds to two decimals with banker's rounding, as GetDEEEAmountForItm does.
			Return Math.Round(GetSORECOPPriceForItm(pItemCode) * pQuantity, 2)
		End Function


#End Region

	End Class

#End Region

#End Region


#Region "SupportedServerType"

	''' <summary>
	''' Declaration order gives HANA the value 0, MSSQL 1 and MSSQL_AND_HANA 2.
	''' </summary>
	Public Enum SupportedServerType
		HANA
		''' <summary> Implique que seulement les fonctions compatible a MSSQL sont utilisable </summary>
		MSSQL
		''' <summary> Implique que seulement les fonctions compatible à la fois avec HANA et MSSQL sont utilisable </summary>
		MSSQL_AND_HANA
	End Enum

#End Region

#Region "Struct MenuStrings"


	''' <summary>
	''' Menu unique IDs are kept as strings, the type SAPbouiCOM uses for menu UIDs.
	''' </summary>
	Public Structure MenuStrings
		Public Const MenuRoot As String = "43520"

		Public Const MenuEquipementClient As String = "3591"
		Public Const MenuContratDeService As String = "3585"

		Public Const MenuCherche As String = "1281"
		Public Const MenuNouveau As String = "1282"
		Public Const MenuSuivant As String = "1288"
		Public Const MenuPrecedent As String = "1289"
		Public Const MenuPremier As String = "1290"
		Public Const MenuDernier As String = "1291"
		Public Const MenuActualiser As String = "1304"
		Public Const MenuImpressionDocumentsVentes As String = "2058"

		Public Const MenuDefinition As String = "43525"

		Public Const MenuDevis As String = "2049"
		Public Const MenuVente As String = "2048"
		Public Const MenuAchats As String = "2304"
		Public Const MenuProduction As String = "4352"
		Public Const MenuFacture As String = "2053"

		' Menu addon O1
		Public Const MenuAddOn As String = "43523"

		Public Const MenuCancel As String = "1284"
		Public Const MenuClose As String = "1286"

		Public Const MenuSupprimerLigne As String = "1293"
		Public Const MenuAjouterLigne As String = "1292"
		Public Const MenuDuppliquerLigne As String = "1294"

		Public Const MenuDupliquer As String = "1287"
		Public Const MenuSupprimer As String = "1283"

		Public Const MenuRestaurerColonne As String = "1297"
		Public Const MenuAdapterColonne As String = "1300"

		''' <summary>
		''' A VB Structure must declare at least one instance member. Every other member here is a
		''' shared constant, so EnumNew is that instance member.
		''' </summary>
		Public EnumNew As String

	End Structure

#End Region

#Region "Struct FormStrings"


	''' <summary>
	''' Form type identifiers are kept as strings, including the long IDs such as FormDevisAchat.
	''' </summary>
	Public Structure FormStrings
		Public Const FormFacture As String = "133"
		Public Const FormFichePartenaire As String = "134"

		Public Const FormBCClient As String = "139"
		Public Const FormBLClient As String = "140"

		Public Const FormFactureFournisseur As String = "141"
		Public Const FormBCFournisseur As String = "142"
		Public Const FormBLFournisseur As String = "143"

		Public Const FormDevis As String = "149"

		Public Const FormArticle As String = "150"

		Public Const FormAvoirClient As String = "179"
		Public Const FormRetourClient As String = "180"

		Public Const FormAvoirFournisseur As String = "181"
		Public Const FormRetourFournisseur As String = "182"
		Public Const FormDevisAchat As String = "540000988"

		'-- propre au contrat de service
		Public Const FormAppelClient As String = "60110"

		Public Const FormPaiementComptant As String = "60090"

		Public Const FormFacturePrePaiementClient As String = "60091"
		Public Const FormFacturePrePaiementFournisseur As String = "60092"

		Public Const FormContratDeService As String = "60126"

		Public Const FormFicheEquipementClient As String = "60150"

		Public Const FormTraduction As String = "60422"

		Public Const FormDetailLot As String = "65053"

		Public Const FormActivite As String = "651"

		Public Const FormFactureAcompteClient As String = "65300"
		Public Const FormFactureAcompteFournisseur As String = "65301"

		Public Const FormDemandeAcompteClient As String = "65308"
		Public Const FormDemandeAcompteFournisseur As String = "65309"

		Public Const FormSortieDeStock As String = "720"
		Public Const FormEntreeDeStock As String = "721"

		Public Const FormTransfertDeStock As String = "940"

		Public Const FormOrdreProduction As String = "65211"

		Public Const FormDemandeAchat As String = "1470000200"

		''' <summary>
		''' Same role as MenuStrings.EnumNew: the one instance member this Structure needs.
		''' </summary>
		Public EnumNew As String

	End Structure

#End Region

#Region "Enum EnumLogType"

	Public Enum EnumLogType
		LogNone
		LogError
		LogWarningAndError
		LogAll
	End Enum

#End Region

#Region "Structure structBackupLinkServiceContract"

	''' <summary>
	''' ContractLines is an untyped VB Collection, so nothing restricts what type its elements are.
	''' </summary>
	Public Structure structBackupLinkServiceContract
		Public ContractID As Integer
		Public ContractType As SAPbobsCOM.BoContractTypes
		Public ContractLines As Collection
	End Structure

	''' <summary>
	''' Date fields left unset hold Date.MinValue. Userfields is a reference type, so copies of this
	''' structure share one Hashtable.
	''' </summary>
	Public Structure structBackupLinkServiceContract_Line
		Public InternalSerialNum As String
		Public ManufacturerSerialNum As String
		Public ItemCode As String
		Public StartDate As Date
		Public TerminationDate As Date
		Public EndDate As Date
		Public Userfields As Hashtable
	End Structure

#End Region

#Region "Struct structBackupLinkCustomerEquipmentCard"

	Public Structure structBackupLinkCustomerEquipmentCard
		Public InsID As Integer
		Public colContractID As Collection
	End Structure

#End Region

#Region "Struct ObjectIDs"

	Public Structure ObjectIDs
		Public Const FactureClient As Integer = 13
		Public Const AvoirClient As Integer = 14
		Public Const BLClient As Integer = 15
		Public Const RetourClient As Integer = 16
		Public Const BCClient As Integer = 17

		Public Const FactureFournisseur As Integer = 18
		Public Const AvoirFournisseur As Integer = 19
		Public Const BLFournisseur As Integer = 20
		Public Const RetourFournisseur As Integer = 21
		Public Const BCFournisseur As Integer = 22

		Public Const Devis As Integer = 23

		Public Const EntreeStock As Integer = 59
		Public Const SortieStock As Integer = 60
		Public Const TransfertStock As Integer = 67

		''' <summary>
		''' The one instance member a Structure needs, since all the IDs are shared constants.
		''' </summary>
		Public EnumNew As String

	End Structure

#End Region

#Region "Enumeration Sql_Object_Type"
	Public Enum Sql_Object_Type
		Fonction
		Procedure
		Vue
		Table
		TableType
	End Enum
#End Region

#Region "Enumeration enSQLSaveMode"

	Public Enum enSQLSaveMode
		Local_Registre
		Global_Registre
		Database
		Auto
	End Enum

#End Region

#Region "Debug"

	''' <summary> permet de contrôler que chaque champs ou table est bien libéré et qu'aucune référence n'est trainante </summary>
	Public Class DebugHelper

		''' <summary> permet de contrôler que le nombre de reference sur un champs ou une table est bien libéré (réservé aux Debug) </summary>
		Public Shared Sub TestRefCount(Optional ByVal pTag As String = "")
			Dim ooUDFMD As UserFieldsMD

			' The DI API refuses to add or remove a user field while other metadata objects are
			' still referenced. Creating and removing this test field therefore fails, with an
			' exception tagged by pTag, whenever a reference was left unreleased.
			ooUDFMD = SBOcomp.GetBusinessObject(BoObjectTypes.oUserFields)
			Try
				If UDFExists("ORDR", "OPT1_SBOT_TSTZU") = False Then
					ooUDFMD.TableName = "ORDR"
					ooUDFMD.Name = "OPT1_SBOT_TSTZU"
					ooUDFMD.Description = "ZU test temporaire"
					ooUDFMD.Size = 1
					ooUDFMD.Type = BoFieldTypes.db_Alpha
					' Valeurs possible
					ooUDFMD.ValidValues.Value = "Y"
					ooUDFMD.ValidValues.Description = "Oui"
					ooUDFMD.ValidValues.Add()
					ooUDFMD.ValidValues.Value = "N"
					ooUDFMD.ValidValues.Description = "Non"
					' Configuration des propriétés
					ooUDFMD.Mandatory = SAPbobsCOM.BoYesNoEnum.tYES
					ooUDFMD.DefaultValue = "Y"
					If ooUDFMD.Add() <> 0 Then Throw New Exception("Creation ZU test impossible (" & pTag & ") : " & SBOcomp.GetLastErrorDescription)
				End If
				Dim l_str_FieldID As String
				' CUFD stores the alias without its U_ prefix. GetByKey needs the numeric FieldID
				' found here together with the table name.
				l_str_FieldID = GetSelect("SELECT FieldID FROM CUFD WHERE TableID='ORDR' AND AliasID='OPT1_SBOT_TSTZU'")
				If l_str_FieldID = "" Then Throw New Exception("Suppression ZU test impossible (" & pTag & ") : ZU introuvable")
				If ooUDFMD.GetByKey("ORDR", l_str_FieldID) = True Then
					If ooUDFMD.Remove() <> 0 Then Throw New Exception("Suppression ZU test impossible (" & pTag & ") : " & SBOcomp.GetLastErrorDescription)
				Else
					Throw New Exception("Suppression ZU test impossible (" & pTag & ") : chargement ZU impossible")
				End If
				SBOTools.ReleaseComObject(ooUDFMD)
			Catch ex As Exception
				' Releases the metadata object on every failure, then rethrows with Throw alone so
				' the original stack trace is kept.
				SBOTools.ReleaseComObject(ooUDFMD) : Throw
			End Try
		End Sub

	End Class

#End Region

End Class

Public Class VersionFilesLib

#Region "Synchronisation de fichiers"

	''' <summary>
	''' Any read failure, such as a missing file, gives "0", so a shared directory without a version
	''' file is treated as version "0".
	''' </summary>
	Private Shared Function ReadVersion(pFileVersion As String) As String
		ReadVersion = "0"
		Try
			'-- lecture du fichier de version
			ReadVersion = FileRead(pFileVersion, False, True, Nothing, True)
		Catch ex As Exception
			ReadVersion = "0"
		End Try
	End Function

	''' <summary>
	''' Builds the version file path, for example D:\Partage with AppName "Outil" gives
	''' D:\Partage\Outil.ver. Without AppName, the application's ProductName is used.
	''' </summary>
	Private Shared Function GetFileVerName(SharedDirectory As String, Optional AppName As String = Nothing) As String
		Try
			If AppName IsNot Nothing Then
				Return SharedDirectory & "\" & AppName & ".ver"
			Else
				Return SharedDirectory & "\" & System.Windows.Forms.Application.ProductName & ".ver"
			End If
		Catch ex As Exception

		End Try
		Return SharedDirectory & "\" & System.Windows.Forms.Application.ProductName & ".ver"
	End Function

	Public Shared Sub UpdateSharedDirectory(SharedDirectory As String, FilesList As Collection, VersionNumber As String, Optional AppName As String = Nothing, Optional pSharedVersionFile As String = Nothing, Optional pForceUpdate As Boolean = False)
		Dim sVersionFile As String
		Dim bUpdate As Boolean
		Dim sDirectoryList As String()
		Dim sFilesList As String()
		Dim unSubDir As String
		Dim unSubDirShared As String
		Dim unSubDirNew As String
		Dim iFile As Integer
		Dim unFile As String
		Dim unFileShared As String
		Dim unFileNew As String
		Dim sFileToTest As String
		Dim FileShortName As String

		Try
			If pSharedVersionFile Is Nothing Then
				'-- récupération du fichier de version
				sVersionFile = GetFileVerName(SharedDirectory, AppName)
			Else
				sVersionFile = SharedDirectory & "\" & pSharedVersionFile
			End If
			bUpdate = False

			' Continues only when pForceUpdate is set or the company user is manager in any letter
			' case, and IsUpperVersion also accepts the stored version against VersionNumber.
			' bUpdate is still False here, so every other case leaves the Sub.
			If (pForceUpdate OrElse SBOTools.SBOcomp.UserName.ToUpper = "MANAGER") AndAlso IsUpperVersion(ReadVersion(sVersionFile), VersionNumber) Then
				'-- l'utilisateur est le master, il a le droit a la mise à jour
			ElseIf bUpdate = False Then
				Exit Sub
			End If

			'-- récupération des listes
			sDirectoryList = System.IO.Directory.GetDirectories(SharedDirectory)
			sFilesList = System.IO.Directory.GetFiles(SharedDirectory)
			'-- creation du dossier de sauvegarde
			System.IO.Directory.CreateDirectory(SharedDirectory & "\Save_" & VersionNumber.Replace(".", "_") & "\")

			'--création d'une sauvegarde de l'ancien dossier partagé
			For iFile = 0 To sDirectoryList.Length - 1
				unSubDir = sDirectoryList(iFile).Replace("/", "\")
				' Subdirectories are moved, not copied, so they leave the shared directory.
				' Earlier Save_ folders are skipped, and a same-named entry already in this backup
				' is deleted first so a rerun can move it again.
				If unSubDir.Contains("\Save_") = False Then
					unSubDirShared = sDirectoryList(iFile)
					unSubDirNew = SharedDirectory & "\Save_" & VersionNumber.Replace(".", "_") & "\" & unSubDir.Substring(unSubDir.LastIndexOf("\") + 1)

					If System.IO.Directory.Exists(unSubDirNew) Then System.IO.Directory.Delete(unSubDirNew, True)

					System.IO.Directory.Move(unSubDirShared, unSubDirNew)
				End If

			Next

			For iFile = 0 To sFilesList.Length - 1

				unFile = sFilesList(iFile).Replace("/", "\")

				unFileShared = sFilesList(iFile)
				unFileNew = SharedDirectory & "\Save_" & VersionNumber.Replace(".", "_") & "\" & unFile.Substring(unFile.LastIndexOf("\") + 1)

				If File.Exists(unFileNew) Then File.Delete(unFileNew)

				' The version file is moved rather than copied, so it is missing from the shared
				' directory until FileWrite recreates it at the end. The match is an exact string
				' comparison with the path GetFiles returned.
				If sFilesList(iFile) = sVersionFile Then
					System.IO.File.Move(unFileShared, unFileNew)
				Else
					System.IO.File.Copy(unFileShared, unFileNew)
				End If

			Next

			' Each source file is placed flat in the shared directory under its short name. Files
			' that are new there are copied without asking. An existing file is replaced only if
			' pForceUpdate is set or the user answers yes, through the SBO message box when SBOapp
			' exists and MsgBox otherwise.
			For Each sFileToTest In FilesList

				FileShortName = sFileToTest.Replace("/", "\")
				FileShortName = FileShortName.Substring(FileShortName.LastIndexOf("\") + 1)

				If System.IO.File.Exists(SharedDirectory & "\" & FileShortName) Then
					If SBOTools.SBOapp Is Nothing Then
						If (pForceUpdate OrElse MsgBox("Le fichier """ & FileShortName & """ n'est pas à jour. Souhaitez vous le mettre à jour ? ", MsgBoxStyle.YesNo) = MsgBoxResult.Yes) Then
							System.IO.File.Copy(sFileToTest, SharedDirectory & "\" & FileShortName, True)
						End If
					Else
						If (pForceUpdate OrElse SBOTools.SBOapp.MessageBox("Le fichier """ & FileShortName & """ n'est pas à jour. Souhaitez vous le mettre à jour ? ", 1, "Oui", "Non", "") = 1) Then
							System.IO.File.Copy(sFileToTest, SharedDirectory & "\" & FileShortName, True)
						End If
					End If
				Else
					System.IO.File.Copy(sFileToTest, SharedDirectory & "\" & FileShortName, True)
				End If

			Next

			'-- maj du fichier de version
			FileWrite(sVersionFile, VersionNumber, False, False, Nothing)

		Catch ex As Exception
			' Errors are shown and not rethrown. A failure before FileWrite leaves the new version
			' number unwritten, so the update is attempted again on the next call.
			MsgBox(ex.Message)
		End Try

	End Sub

	''' <summary>
	''' Copies each top-level shared file, optionally filtered by SearchPatern, into LocalDirectory,
	''' which defaults to the application folder. Subdirectories are not visited.
	''' </summary>
	Public Shared Sub UpdateLocalDirectory(SharedDirectory As String, Optional LocalDirectory As String = Nothing, Optional SearchPatern As String = Nothing)
		Dim FilesList As String()
		Dim FileShared As String
		Dim FileLocal As String
		Dim FileShortName As String

		If LocalDirectory Is Nothing Then LocalDirectory = My.Application.Info.DirectoryPath

		If SearchPatern Is Nothing Then
			FilesList = Directory.GetFiles(SharedDirectory)
		Else
			FilesList = Directory.GetFiles(SharedDirectory, SearchPatern)
		End If

		For Each FileShared In FilesList

			FileLocal = FileShared.Replace("/", "\")
			FileShortName = FileLocal.Substring(FileLocal.LastIndexOf("\") + 1)
			' Skips any name ending in "ver", which covers the .ver version files.
			If FileShortName.EndsWith("ver") = False Then
				' A copy happens when the local file is missing or its UTC last-write time differs
				' in either direction. File.Copy keeps the source's last-write time, so a file
				' copied once is skipped on later runs until the shared file changes.
				If Not File.Exists(LocalDirectory & "\" & FileShortName) OrElse File.GetLastWriteTimeUtc(FileShared) <> File.GetLastWriteTimeUtc(LocalDirectory & "\" & FileShortName) Then
					File.Copy(FileShared, LocalDirectory & "\" & FileShortName, True)
				End If
			End If

		Next

	End Sub

#End Region


End Class
