Imports System.IO
Imports System.Xml
Imports System.Xml.Xsl
Imports System.Xml.XPath

Public Class XSLReports
    ''' <summary>
    ''' Serializes the dataset as XML, with the dataset name as the root and one element per row
    ''' named after its table, so stylesheet paths must use those names.
    ''' </summary>
    Public Shared Function ApplyTransform(ByVal ds As DataSet, ByVal xsl As String) As String
        Try
            'Transform the data to a memory stream
            Dim dataDoc As New XmlDataDocument(ds)

            Dim dataStream As New MemoryStream()

            ' Save leaves the position at the end, so the stream is rewound before it is read.
            dataDoc.Save(dataStream)

            'reposition the stream to beginning
            dataStream.Seek(0, SeekOrigin.Begin)

            '---Setup a XmlReader to read the transformed data in stream
            Dim xmlReaderData As XmlReader = XmlReader.Create(dataStream)

            'setup a XslCompiledTransform to do the transformation
            Dim xslTran As New XslCompiledTransform()

            'setup an XmlDocument to store the Xsl stylesheet
            Dim xslStyleSheet As New XmlDocument()
            ' External entities and DTD references in the stylesheet text are not fetched while it
            ' is parsed.
            xslStyleSheet.XmlResolver = Nothing

            xslStyleSheet.LoadXml(xsl)

            xslTran.Load(xslStyleSheet) '--load the xsl style sheet

            'Instantiate an output file to hold the output
            Dim outputStream As New MemoryStream()

            'Transform the data!
            xslTran.Transform(xmlReaderData, Nothing, outputStream)

            'Position the stream to beginning
            outputStream.Seek(0, SeekOrigin.Begin)

            'Load the stream to the StreamReader object
            Dim tmpStreamReader As New StreamReader(outputStream)

            ' The text is whatever the stylesheet's xsl:output produces, including an XML
            ' declaration unless the stylesheet omits one.
            Dim strContents As String = tmpStreamReader.ReadToEnd()

            tmpStreamReader.Close()

            'Ok. Now it's time for cleaning up
            xmlReaderData.Close()

            xslStyleSheet = Nothing
            xslTran = Nothing

            Return strContents
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Shared Function ApplyTransform(ByVal xmlds As String, ByVal xsl As String) As String
        Try
            'Carga la hoja de estilo
            Dim xslTran As New XslCompiledTransform()
            Dim xslStyleSheet As New XmlDocument
            xslStyleSheet.XmlResolver = Nothing
            xslStyleSheet.LoadXml(xsl)
            xslTran.Load(xslStyleSheet)
            'Instantiate an output file to hold the output
            Dim outputStream As New MemoryStream()

            'Aplica la transformación y guarda el resultado en stream
            Dim dsdoc = New XmlDocument
            dsdoc.XmlResolver = Nothing
            ' xmlds must be a whole document with a single root element; a fragment makes LoadXml
            ' throw.
            dsdoc.LoadXml(xmlds)

            xslTran.Transform(dsdoc, Nothing, outputStream)
            'Position the stream to beginning
            outputStream.Seek(0, SeekOrigin.Begin)

            Dim tmpStreamReader As New StreamReader(outputStream)
            ApplyTransform = tmpStreamReader.ReadToEnd
            tmpStreamReader.Close()

            'Ok. Now it's time for cleaning up
            dsdoc = Nothing
            xslTran = Nothing

        Catch ex As Exception
            Throw ex
        End Try

    End Function
End Class
