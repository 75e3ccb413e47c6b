' Copies addresses from a base sales document onto a target document, tracks DI business objects
' so they can be released together, and builds an in-memory copy of user metadata definitions
' (user tables, fields with their valid values, keys with their columns) in a DataSet shaped like
' the company's own metadata tables. The DataSet is filled either from DI metadata objects through
' the AddDef_ methods or from a semicolon-separated text file through LoadDefs. The constructor
' runs Init_ds first, because every AddDef_ method and LoadDefs looks its tables up by name in ds
' and expects them to exist. In LoadDefs, a TABLE line sets the column layout used by the data
' lines that follow it.
Imports IXVINOR_ClassLib
Imports System.Data
Imports SAPbobsCOM
Imports System.IO
Imports System.Text


Partial Public Class SBOTools
    Partial Public Class DI


#Region "Documents"
        Partial Public Class Documents
            Private Enum enumAddOrUpdateMethode
                Add = 0
                Update = 1
            End Enum

            ''' <summary>
            ''' Ship-to is compared on Address2 and bill-to on Address, each only when its check
            ''' flag is on. Returns 0 when nothing differed or the target saved, and -1 when the
            ''' target's Update returns a nonzero code. For example, with pCheck_billTo False and
            ''' different Address2 values, only the ship-to part is copied before Update runs.
            ''' </summary>
            Public Shared Function UpdateAdressesfromBaseDocument(ByRef pBaseDoc As SAPbobsCOM.Documents _
                                                 , ByRef ptargetDoc As SAPbobsCOM.Documents _
                                                 , Optional ByVal pCheck_billTo As Boolean = True _
                                                 , Optional ByVal pCheck_ShipTo As Boolean = True) As Integer
                Dim BaseDocAdressExtension As SAPbobsCOM.AddressExtension = pBaseDoc.AddressExtension
                Dim targetDocAdressExtension As SAPbobsCOM.AddressExtension = ptargetDoc.AddressExtension
                ' Records whether either block changed the target, so Update is called at most
                ' once for both addresses.
                Dim ret As Boolean = False

                If pCheck_ShipTo AndAlso pBaseDoc.Address2 <> ptargetDoc.Address2 Then
                    ret = True
                    ' A non-empty ShipToCity on the base is taken as the sign of a structured
                    ' address, and its parts are copied one by one. In this branch the Address2
                    ' text itself is not assigned.
                    If BaseDocAdressExtension.ShipToCity <> "" Then
                        With targetDocAdressExtension
                            .ShipToAddress2 = BaseDocAdressExtension.ShipToAddress2
                            .ShipToAddress3 = BaseDocAdressExtension.ShipToAddress3
                            .ShipToBlock = BaseDocAdressExtension.ShipToBlock
                            .ShipToBuilding = BaseDocAdressExtension.ShipToBuilding
                            .ShipToCity = BaseDocAdressExtension.ShipToCity
                            .ShipToCountry = BaseDocAdressExtension.ShipToCountry
                            .ShipToCounty = BaseDocAdressExtension.ShipToCounty
                            .ShipToGlobalLocationNumber = BaseDocAdressExtension.ShipToGlobalLocationNumber
                            .ShipToState = BaseDocAdressExtension.ShipToState
                            .ShipToStreet = BaseDocAdressExtension.ShipToStreet
                            .ShipToStreetNo = BaseDocAdressExtension.ShipToStreetNo
                            .ShipToZipCode = BaseDocAdressExtension.ShipToZipCode
                        End With
                    Else
                        ' With no ship-to city on the base, only the free-text address block is
                        ' carried over.
                        ptargetDoc.Address2 = pBaseDoc.Address2
                    End If
                End If
                ' Same rule as for ship-to, applied to the billing address and BillToCity.
                If pCheck_billTo AndAlso pBaseDoc.Address <> ptargetDoc.Address Then
                    ret = True
                    If BaseDocAdressExtension.BillToCity <> "" Then
                        With targetDocAdressExtension
                            .BillToAddress2 = BaseDocAdressExtension.BillToAddress2
                            .BillToAddress3 = BaseDocAdressExtension.BillToAddress3
                            .BillToBlock = BaseDocAdressExtension.BillToBlock
                            .BillToBuilding = BaseDocAdressExtension.BillToBuilding
                            .BillToCity = BaseDocAdressExtension.BillToCity
                            .BillToCountry = BaseDocAdressExtension.BillToCountry
                            .BillToCounty = BaseDocAdressExtension.BillToCounty
                            .BillToGlobalLocationNumber = BaseDocAdressExtension.BillToGlobalLocationNumber
                            .BillToState = BaseDocAdressExtension.BillToState
                            .BillToStreet = BaseDocAdressExtension.BillToStreet
                            .BillToStreetNo = BaseDocAdressExtension.BillToStreetNo
                            .BillToZipCode = BaseDocAdressExtension.BillToZipCode
                        End With
                    Else
                        ptargetDoc.Address = pBaseDoc.Address
                    End If
                End If
                If ret Then
                    ' A nonzero return from Update is reduced to -1. No error text is passed back
                    ' to the caller.
                    If ptargetDoc.Update() <> 0 Then
                        Return -1
                    End If
                End If

                Return 0
            End Function


        End Class

#End Region

        ''' <summary>
        ''' Creates business objects through one company and keeps every object it hands out in
        ''' ColObject. Dispose can then release them all at once, which suits a Using block around a
        ''' series of DI calls.
        ''' </summary>
        Public Class BusinessObjectManager
            Implements IDisposable
            Private disposedValue As Boolean = False        ' Pour détecter les appels redondants
            Private ColObject As Collection
            Private Sbocomp As SAPbobsCOM.Company

            ''' <summary>
            ''' Releases each tracked object. An exception from one release is swallowed so the
            ''' remaining objects are still released. The disposing argument is not consulted, and
            ''' disposedValue makes any second call a no-op.
            ''' </summary>
            Protected Overridable Sub Dispose(ByVal disposing As Boolean)
                If Me.disposedValue = False Then
                    For Each obj In ColObject
                        Try
                            SBOTools.ReleaseComObject(obj)
                        Catch ex As Exception
                        End Try
                    Next
                End If
                Me.disposedValue = True
            End Sub

            ''' <summary>
            ''' Returns the object untyped, so callers cast it to the interface matching the
            ''' BoObjectTypes they asked for. Every object returned here is released when the
            ''' manager is disposed.
            ''' </summary>
            Public Function GetBusinessObject(Obj As BoObjectTypes) As Object
                Dim ret As Object = Sbocomp.GetBusinessObject(Obj)
                ColObject.Add(ret)
                Return ret
            End Function

            ''' <summary>
            ''' Passing Nothing falls back to the shared SBOTools.SBOcomp company.
            ''' </summary>
            Public Sub New(Optional ByRef pSbocomp As SAPbobsCOM.Company = Nothing)
                ColObject = New Collection

                If pSbocomp Is Nothing Then
                    Sbocomp = SBOTools.SBOcomp
                Else
                    Sbocomp = pSbocomp
                End If

            End Sub
            ''' <summary>
            ''' Standard IDisposable entry point, which forwards to the overridable
            ''' Dispose(Boolean).
            ''' </summary>
            Public Sub Dispose() Implements IDisposable.Dispose
                Dispose(True)
                GC.SuppressFinalize(Me)
            End Sub
        End Class

        Partial Public Class UserMetaDataDefinitionsManager
            ''' <summary>
            ''' Holds the five tables OUTB, CUFD, UFD1, OUKD and UKD1 created by Init_ds. The
            ''' AddDef_ methods and LoadDefs index it by these exact names.
            ''' </summary>
            Public ds As DataSet = Nothing
            Public ColTablesToCreate, ColFieldsToCreate, ColIndexsToCreate As Collection
            ''' <summary>
            ''' Adds one OUTB row from a UserTablesMD object. ObjectType stores the integer value of
            ''' the table type enum.
            ''' </summary>
            Public Sub AddDef_UserTableMD(ByRef SBOudt As SAPbobsCOM.UserTablesMD)
                Dim OUTB As DataTable = ds.Tables("OUTB")
                Dim dr As DataRow = OUTB.NewRow
                With SBOudt
                    dr("TableName") = .TableName
                    dr("Descr") = .TableDescription
                End With

                dr("ObjectType") = CInt(SBOudt.TableType)
                ' Any exception while reading Archivable is treated as "N", so the row is still
                ' added.
                Try
                    dr("Archivable") = IIf(SBOudt.Archivable = BoYesNoEnum.tYES, "Y", "N")
                Catch ex As Exception
                    dr("Archivable") = "N"
                End Try
                OUTB.Rows.Add(dr)
            End Sub
            ''' <summary>
            ''' Adds one CUFD row for the field and one UFD1 row for each non-empty valid value.
            ''' FieldID is the CUFD row count before the add, so numbering runs across all tables
            ''' rather than per table. For example, after three fields of any tables have been
            ''' added, the next one gets FieldID 3.
            ''' </summary>
            Public Sub AddDef_UserFieldMD(ByRef SBOudf As SAPbobsCOM.UserFieldsMD)
                Dim CUFD As DataTable = ds.Tables("CUFD")
                Dim UFD1 As DataTable = ds.Tables("UFD1")
                Dim dr As DataRow = CUFD.NewRow
                Dim drV As DataRow
                With SBOudf
                    dr("TableID") = .TableName
                    dr("FieldID") = CUFD.Rows.Count
                    dr("AliasID") = .Name
                    dr("Descr") = .Description
                    ' Float maps to "B". A type not listed here leaves TypeID unset in the new
                    ' row.
                    Select Case .Type
                        Case BoFieldTypes.db_Alpha
                            dr("TypeID") = "A"
                        Case BoFieldTypes.db_Date
                            dr("TypeID") = "D"
                        Case BoFieldTypes.db_Float
                            dr("TypeID") = "B"
                        Case BoFieldTypes.db_Memo
                            dr("TypeID") = "M"
                        Case BoFieldTypes.db_Numeric
                            dr("TypeID") = "N"
                    End Select
                    ' Each DI subtype is mapped to a one-character EditType code, and st_None
                    ' becomes an empty string.
                    Select Case .SubType
                        Case BoFldSubTypes.st_None
                            dr("EditType") = ""
                        Case BoFldSubTypes.st_Address
                            dr("EditType") = "?"
                        Case BoFldSubTypes.st_Quantity
                            dr("EditType") = "Q"
                        Case BoFldSubTypes.st_Percentage
                            dr("EditType") = "%"
                        Case BoFldSubTypes.st_Image
                            dr("EditType") = "I"
                        Case BoFldSubTypes.st_Link
                            dr("EditType") = "B"
                        Case BoFldSubTypes.st_Measurement
                            dr("EditType") = "M"
                        Case BoFldSubTypes.st_Phone
                            dr("EditType") = "#"
                        Case BoFldSubTypes.st_Price
                            dr("EditType") = "P"
                        Case BoFldSubTypes.st_Time
                            dr("EditType") = "T"
                        Case BoFldSubTypes.st_Rate
                            dr("EditType") = "R"
                        Case BoFldSubTypes.st_Sum
                            dr("EditType") = "S"
                    End Select
                    dr("SizeID") = .Size
                    dr("EditSize") = .EditSize
                    dr("Dflt") = .DefaultValue
                    dr("NotNull") = IIf(.Mandatory = BoYesNoEnum.tYES, "Y", "N")
                    dr("RTable") = .LinkedTable
                End With
                CUFD.Rows.Add(dr)
                ' Valid values are tied to the field through the TableID and FieldID just stored.
                ' IndexID is the raw position ii, so skipped empty values leave gaps. For example,
                ' the values "", "A", "B" give rows with IndexID 1 and 2.
                With SBOudf.ValidValues
                    Dim ii As Integer
                    For ii = 0 To .Count - 1
                        .SetCurrentLine(ii)
                        If .Value <> "" Then
                            drV = UFD1.NewRow
                            drV("TableID") = dr("TableID")
                            drV("FieldID") = dr("FieldID")
                            drV("IndexID") = ii
                            drV("FldValue") = .Value
                            drV("Descr") = .Description
                            UFD1.Rows.Add(drV)
                        End If
                    Next
                End With
            End Sub
            ''' <summary>
            ''' Adds one OUKD row for the key and one UKD1 row for each key element. KeyId is the
            ''' OUKD row count before the add, numbered across all tables, and each element row
            ''' repeats that KeyId with SubKeyId set to its position.
            ''' </summary>
            Public Sub AddDef_UserKeysMD(ByRef SBOudk As SAPbobsCOM.UserKeysMD)
                Dim OUKD As DataTable = ds.Tables("OUKD")
                Dim UKD1 As DataTable = ds.Tables("UKD1")
                Dim dr As DataRow = OUKD.NewRow
                Dim drE As DataRow
                With SBOudk
                    dr("KeyId") = OUKD.Rows.Count
                    dr("TableName") = .TableName
                    dr("KeyName") = .KeyName
                    dr("UniqueKey") = IIf(.Unique = BoYesNoEnum.tYES, "Y", "N")
                End With
                OUKD.Rows.Add(dr)
                With SBOudk.Elements
                    Dim ii As Integer
                    For ii = 0 To .Count - 1
                        .SetCurrentLine(ii)
                        drE = UKD1.NewRow

                        drE("TableName") = SBOudk.TableName
                        drE("KeyId") = dr("KeyId")
                        drE("SubKeyId") = ii
                        drE("ColAlias") = .ColumnAlias
                        UKD1.Rows.Add(drE)
                    Next
                End With
            End Sub
            ''' <summary>
            ''' Builds the DataSet at construction, so the company connection used by Init_ds has to
            ''' be usable by then.
            ''' </summary>
            Sub New()
                ColTablesToCreate = New Collection
                ColFieldsToCreate = New Collection
                ColIndexsToCreate = New Collection
                Init_ds()
            End Sub
            ''' <summary>
            ''' Every query uses "WHERE 1=2", which returns no rows. RecordsetToDatatable therefore
            ''' brings back only the column layout of each metadata table. One recordset serves all
            ''' five queries and is released at the end.
            ''' </summary>
            Private Sub Init_ds()
                Dim rs As SAPbobsCOM.Recordset = SBOcomp.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
                ds = New DataSet
                Dim dt As DataTable
                rs.DoQuery("SELECT * FROM OUTB WHERE 1=2")
                dt = RecordsetToDatatable(rs)
                dt.TableName = "OUTB"
                ds.Tables.Add(dt)
                rs.DoQuery("SELECT * FROM CUFD WHERE 1=2")
                dt = RecordsetToDatatable(rs)
                dt.TableName = "CUFD"
                ds.Tables.Add(dt)
                rs.DoQuery("SELECT * FROM UFD1 WHERE 1=2")
                dt = RecordsetToDatatable(rs)
                dt.TableName = "UFD1"
                ds.Tables.Add(dt)
                rs.DoQuery("SELECT * FROM OUKD WHERE 1=2")
                dt = RecordsetToDatatable(rs)
                dt.TableName = "OUKD"
                ds.Tables.Add(dt)
                rs.DoQuery("SELECT * FROM UKD1 WHERE 1=2")
                dt = RecordsetToDatatable(rs)
                dt.TableName = "UKD1"
                ds.Tables.Add(dt)
                SBOTools.ReleaseComObject(rs)
            End Sub

            ''' <summary>
            ''' Reads the file as UTF-8 line by line and logs each line at level 6. Each line is
            ''' split on ";" by Objets.StrSplitWithDblQuote, and the first field chooses the action.
            ''' A TABLE line must appear before any data line, because data lines look their column
            ''' names up in hEntete.
            ''' </summary>
            Public Sub LoadDefs(ByVal pFileName As String)
                Dim sr As New StreamReader(pFileName, Encoding.UTF8)
                Dim ligneTexte, Entete() As String
                Dim dr As DataRow
                Dim dt As DataTable
                Dim hEntete As Hashtable = Nothing
                Dim i As Integer

                Do Until sr.EndOfStream
                    ligneTexte = sr.ReadLine
                    AddLog("SBOTools.UserMetaDataDefinitionsManager.LoadDefs : " & ligneTexte, 6)
                    Entete = Objets.StrSplitWithDblQuote(ligneTexte, ";")
                    ' Lines with fewer than five fields are ignored whatever their first field.
                    ' For example, "TABLE;TableName;Descr;ObjectType" has four fields and is
                    ' skipped.
                    If Entete.Length > 4 Then
                        Select Case Entete(0)
                            Case "TABLE"
                                ' Maps each field position, as a string "1", "2" and so on, to a
                                ' column name. The layout stays in effect for every following data
                                ' line, whichever table that line names, until the next TABLE
                                ' line.
                                hEntete = New Hashtable
                                For i = 1 To Entete.Length - 1
                                    hEntete.Add(i.ToString, Entete(i))
                                Next
                            Case "OUTB"
                                dt = ds.Tables("OUTB")
                                ' Rows.Add() with no values adds a default row at once. Columns
                                ' missing from the header keep their default value.
                                dr = dt.Rows.Add()
                                For i = 1 To Entete.Length - 1
                                    ' File columns that the table does not have are skipped, so
                                    ' extra columns in the file do no harm.
                                    If dt.Columns.Contains(hEntete(i.ToString)) Then
                                        ' DateTime columns are parsed with Objets.Str2DateFr.
                                        ' Other values are assigned as text and converted by the
                                        ' DataRow to the column's type.
                                        If dt.Columns.Item(hEntete(i.ToString)).DataType Is GetType(DateTime) Then
                                            dr.Item(hEntete(i.ToString)) = Objets.Str2DateFr(Entete(i))
                                        Else
                                            dr.Item(hEntete(i.ToString)) = Entete(i)
                                        End If
                                    End If
                                Next
                            ' Same column mapping as for OUTB, applied to field definitions.
                            Case "CUFD"
                                dt = ds.Tables("CUFD")
                                dr = dt.Rows.Add()
                                For i = 1 To Entete.Length - 1
                                    If dt.Columns.Contains(hEntete(i.ToString)) Then
                                        If dt.Columns.Item(hEntete(i.ToString)).DataType Is GetType(DateTime) Then
                                            dr.Item(hEntete(i.ToString)) = Objets.Str2DateFr(Entete(i))
                                        Else
                                            dr.Item(hEntete(i.ToString)) = Entete(i)
                                        End If
                                    End If
                                Next
                            ' Same mapping for valid-value rows. Their TableID and FieldID values
                            ' come straight from the file.
                            Case "UFD1"
                                dt = ds.Tables("UFD1")
                                dr = dt.Rows.Add()
                                For i = 1 To Entete.Length - 1
                                    If dt.Columns.Contains(hEntete(i.ToString)) Then
                                        If dt.Columns.Item(hEntete(i.ToString)).DataType Is GetType(DateTime) Then
                                            dr.Item(hEntete(i.ToString)) = Objets.Str2DateFr(Entete(i))
                                        Else
                                            dr.Item(hEntete(i.ToString)) = Entete(i)
                                        End If
                                    End If
                                Next
                            ' Same mapping for key header rows.
                            Case "OUKD"
                                dt = ds.Tables("OUKD")
                                dr = dt.Rows.Add()
                                For i = 1 To Entete.Length - 1
                                    If dt.Columns.Contains(hEntete(i.ToString)) Then
                                        If dt.Columns.Item(hEntete(i.ToString)).DataType Is GetType(DateTime) Then
                                            dr.Item(hEntete(i.ToString)) = Objets.Str2DateFr(Entete(i))
                                        Else
                                            dr.Item(hEntete(i.ToString)) = Entete(i)
                                        End If
                                    End If
                                Next
                            ' Same mapping for key column rows.
                            Case "UKD1"
                                dt = ds.Tables("UKD1")
                                dr = dt.Rows.Add()
                                For i = 1 To Entete.Length - 1
                                    If dt.Columns.Contains(hEntete(i.ToString)) Then
                                        If dt.Columns.Item(hEntete(i.ToString)).DataType Is GetType(DateTime) Then
                                            dr.Item(hEntete(i.ToString)) = Objets.Str2DateFr(Entete(i))
                                        Else
                                            dr.Item(hEntete(i.ToString)) = Entete(i)
                                        End If
                                    End If
                                Next

                        End Select
                    End If
                Loop
                ' Closing the reader releases the file once every line has been read.
                sr.Close()
            End Sub

        End Class


    End Class
End Class
