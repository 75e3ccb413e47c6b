Partial Public Class SBOTools
    Partial Public Class DI
        Partial Public Class Documents
            Private Shared _ObjTypeTable As New Dictionary(Of Integer, String)
            ''' <summary>
            ''' Filled on first read and reused in both directions. Values are the three-letter
            ''' table suffixes.
            ''' </summary>
            Private Shared ReadOnly Property ObjTypeTable As Dictionary(Of Integer, String)
                Get
                    If _ObjTypeTable.Count = 0 Then
                        _ObjTypeTable.Add(SAPbobsCOM.BoObjectTypes.oQuotations, "QUT")
                        _ObjTypeTable.Add(SAPbobsCOM.BoObjectTypes.oOrders, "RDR")
                        _ObjTypeTable.Add(SAPbobsCOM.BoObjectTypes.oDeliveryNotes, "DLN")
                        _ObjTypeTable.Add(SAPbobsCOM.BoObjectTypes.oInvoices, "INV")
                        _ObjTypeTable.Add(SAPbobsCOM.BoObjectTypes.oReturns, "RDN")
                        _ObjTypeTable.Add(SAPbobsCOM.BoObjectTypes.oCreditNotes, "RIN")

                        _ObjTypeTable.Add(SAPbobsCOM.BoObjectTypes.oPurchaseQuotations, "PQT")
                        _ObjTypeTable.Add(SAPbobsCOM.BoObjectTypes.oPurchaseOrders, "POR")
                        _ObjTypeTable.Add(SAPbobsCOM.BoObjectTypes.oPurchaseDeliveryNotes, "PDN")
                        _ObjTypeTable.Add(SAPbobsCOM.BoObjectTypes.oPurchaseInvoices, "PCH")
                        _ObjTypeTable.Add(SAPbobsCOM.BoObjectTypes.oPurchaseReturns, "RPD")
                        _ObjTypeTable.Add(SAPbobsCOM.BoObjectTypes.oPurchaseCreditNotes, "RPC")

                        _ObjTypeTable.Add(SAPbobsCOM.BoObjectTypes.oInventoryGenExit, "IGE")
                        _ObjTypeTable.Add(SAPbobsCOM.BoObjectTypes.oInventoryGenEntry, "IGN")
                        _ObjTypeTable.Add(SAPbobsCOM.BoObjectTypes.oDrafts, "DRF")
                    End If
                    Return _ObjTypeTable
                End Get
            End Property
            ''' <summary>
            ''' This function translate an Object Type in the prefixe use for draft table
            ''' </summary>
            ''' <param name="pObjType">object type concerned</param>
            ''' <returns>The prefixe of the table linked to the object type</returns>
            ''' <remarks></remarks>
            Public Shared Function ObjectTypeToTableName(pObjType As SAPbobsCOM.BoObjectTypes) As String
                ' Object types not listed in the table throw KeyNotFoundException.
                Return ObjTypeTable.Item(pObjType)
            End Function
            ''' <summary>
            ''' This function translate a TableName to an Object Type used in SAP B1
            ''' </summary>
            ''' <param name="pTableName">The tablename of concerned document</param>
            ''' <returns>The object type of the SAP B1 Object</returns>
            ''' <remarks></remarks>
            Public Shared Function TableNameToObjType(pTableName) As SAPbobsCOM.BoObjectTypes
                ' An unknown or differently cased name returns -1 cast to BoObjectTypes rather
                ' than throwing.
                Dim ObjKey As Integer = -1
                For Each myKey In ObjTypeTable.Keys
                    If ObjTypeTable.Item(myKey) = pTableName Then
                        ObjKey = myKey
                        Exit For
                    End If
                Next
                Return CType(ObjKey, SAPbobsCOM.BoObjectTypes)
            End Function
            ''' <summary>
            ''' This procedure adds a document to SBO Database
            ''' </summary>
            ''' <param name="pDoc">The document Object loaded in program memory</param>
            ''' <param name="pDoNotUpdateSalesTree">Use it only on draft document to create document.</param>
            ''' <returns>SAP Error Number to manage the result (Return 0 is Ok)</returns>
            ''' <remarks></remarks>
            Public Shared Function Add(pDoc As SAPbobsCOM.Documents, Optional pDoNotUpdateSalesTree As Boolean = False) As Integer
                ' Returns the SAP error number from AddOrUpdate; 0 means success.
                Return AddOrUpdate(pDoc, enumAddOrUpdateMethode.Add, pDoNotUpdateSalesTree)
            End Function
            ''' <summary>
            ''' This procedure updates a document in SBO Database
            ''' </summary>
            ''' <param name="pDoc">The document Object loaded in program memory</param>
            ''' <param name="pDoNotUpdateSalesTree">Not Cancel the Base Document for a Line of a Document</param>
            ''' <returns>SAP Error Number to manage the result (Return 0 is Ok)</returns>
            ''' <remarks></remarks>
            Public Shared Function Update(pDoc As SAPbobsCOM.Documents, Optional pDoNotUpdateSalesTree As Boolean = False) As Integer
                Return AddOrUpdate(pDoc, enumAddOrUpdateMethode.Update, pDoNotUpdateSalesTree)
            End Function
        End Class
    End Class
End Class
