' Keeps the schedule list in cyvorio.xml. Generate writes an empty file, and LoadDS reads the file
' into a DataSet shaped by cyvorio.xsd. Add and Delete change the set passed to them, then rewrite
' the whole file from it. Only XmlException is caught and shown; other failures, such as a missing
' file, reach the caller.
Imports System.Xml

Namespace CyvoRio
Module Xml
    ''' <summary>
    ''' The file holds only an empty Schedules root; the column layout comes from cyvorio.xsd in
    ''' LoadDS.
    ''' </summary>
    Public Sub Generate()                               'generate cyvorio.xml
        Try
            Dim xmlDoc As New XmlDocument
            Dim root As XmlElement
            root = xmlDoc.CreateElement("Schedules")
            xmlDoc.AppendChild(root)

            Dim procNode As XmlProcessingInstruction
            procNode = xmlDoc.CreateProcessingInstruction("xml", "version='1.0' encoding='utf-8'")
            ' Inserted before the root so the declaration becomes the document's first node.
            xmlDoc.InsertBefore(procNode, xmlDoc.ChildNodes(0))
            xmlDoc.Save(MyXMLPath)
        Catch e As XmlException
            MsgBox(e.ToString)
        End Try
    End Sub

    Public Function LoadDS() As DataSet
        Try
            Dim ds As New DataSet
            ' The schema is read first so the Schedule table and its column types exist before the
            ' rows are loaded into them.
            ds.ReadXmlSchema(MyXSDPath)
            ds.ReadXml(MyXMLPath)

            Return ds
        Catch e As XmlException
            MsgBox(e.ToString)
            ' On an XmlException the function returns Nothing, so the caller gets no DataSet.
            Exit Function
        End Try
        Exit Function
    End Function
    Public Sub Add(ByVal s_id As String, ByVal s_date As String, ByVal s_mobile As String, ByVal s_message As String, ByVal s_recurr As String, ByVal ds As DataSet)
        'to add schedule/reminder into DataSet
        'then, update/overwrite changes to cyvorio.xml
        Try
            Dim drw As DataRow

            drw = ds.Tables("Schedule").NewRow

            drw.Item("ID") = s_id
            drw.Item("Date") = s_date
            drw.Item("Mobile") = s_mobile
            drw.Item("Message") = s_message
            drw.Item("Recurr") = s_recurr

            ds.Tables("Schedule").Rows.Add(drw)

            ds.AcceptChanges()
            ' The file is replaced with every row now in ds, not just the added one.
            ds.WriteXml(MyXMLPath)          'overwrite xml-file
        Catch e As XmlException
            MsgBox(e.ToString)
        End Try
    End Sub
    Public Sub Delete(ByVal s_id As String, ByVal ds As DataSet)
        'to delete schedule/reminder from DataSet
        'then, update/overwrite changes to cyvorio.xml
        Try
            ' Quotes in the ID are doubled for the filter syntax, so an ID of O'Neil becomes ID =
            ' 'O''Neil'.
            Dim removeid As String = "ID = '" & Replace(s_id, "'", "''") & "'"

            ' Only the first match is removed. When no row matches, indexing the empty result
            ' throws IndexOutOfRangeException, which the XmlException handler does not catch.
            ds.Tables("Schedule").Rows.Remove(ds.Tables("Schedule").Select(removeid)(0))

            ds.AcceptChanges()
            ds.WriteXml(MyXMLPath)          'overwrite xml-file
        Catch e As XmlException
            MsgBox(e.ToString)
        End Try
    End Sub
End Module
End Namespace
