' Flattens an Exception into plain string properties that a DataContract serializer can carry, or
' that ToXML renders as indented XML through XmlSerializer. It can also append exception records
' to a semicolon-separated journal file, with one file per work day. The constructor copies the
' message, source, stack trace and declaring class name, and keeps only one inner message.
' MakeExceptionLine keeps up to two inner levels instead. AddExceptionToJournal builds one line
' with MakeExceptionLine and writes the header row only when the day's file does not exist yet.
Imports System.Runtime.Serialization

<DataContract()> Public Class PrxSimpleException

#Region "Public Properties"
    <DataMember()> Public Property Message() As String = ""
    <DataMember()> Public Property InnerMessage() As String = ""
    <DataMember()> Public Property Source() As String = ""
    <DataMember()> Public Property ClassName() As String = ""
    <DataMember()> Public Property StackTrace() As String = ""
    <DataMember()> Public Property Version() As String = ""
    ''' <summary>
    ''' The initializer runs at construction, so this records when the object was built, not when
    ''' the exception was thrown.
    ''' </summary>
    <DataMember()> Public Property DateOfCreate() As Date = Date.Now

    Public Sub New(ByVal exception As Exception, ByVal version As String)
        If exception IsNot Nothing Then
            Me.Source = exception.Source
            Me.Message = exception.Message
            Me.Version = version
            ' TargetSite is Nothing for an exception that was created but never thrown, and the
            ' null-conditional chain then falls back to an empty string.
            Me.ClassName = If(exception.TargetSite?.ReflectedType?.FullName, "")
            If exception.InnerException IsNot Nothing Then
                ' With two or more nested levels, the second level's message wins and deeper ones
                ' are ignored. For A wrapping B wrapping C wrapping D, InnerMessage is C's
                ' message.
                If exception.InnerException.InnerException IsNot Nothing Then
                    Me.InnerMessage = exception.InnerException.InnerException.Message
                Else
                    Me.InnerMessage = exception.InnerException.Message
                End If
            End If
            Me.StackTrace = exception.StackTrace
        End If
    End Sub


    Public Function ToXML() As String
        Dim xmlWriterSettings As New System.Xml.XmlWriterSettings()
        xmlWriterSettings.Indent = True
        xmlWriterSettings.IndentChars = "    "
        ' This is UTF-16 without a byte-order mark, and because the declaration is omitted, no
        ' encoding attribute appears in the returned text.
        xmlWriterSettings.Encoding = New System.Text.UnicodeEncoding(False, False)
        xmlWriterSettings.OmitXmlDeclaration = True
        Dim serializer As New System.Xml.Serialization.XmlSerializer(Me.GetType())
        Dim stringBuilder As New System.Text.StringBuilder()
        Using xmlWriter As System.Xml.XmlWriter = System.Xml.XmlWriter.Create(stringBuilder, xmlWriterSettings)
            serializer.Serialize(xmlWriter, Me)
        End Using

        Return stringBuilder.ToString()
    End Function

    ''' <summary>
    ''' XmlSerializer, which ToXML uses on this type, needs a public parameterless constructor;
    ''' objects made here keep the empty defaults.
    ''' </summary>
    Public Sub New()

    End Sub
#End Region

#Region "Static Methods"

    Public Shared Sub AddExceptionToJournal(ByVal exception As Exception, ByVal destFolder As String, ByVal fileName As String, ByVal workDate As Date)
        ' The journal name depends only on workDate, as in JrnYYYY-MM-DD.csv, so all exceptions
        ' for one work day share one file.
        Dim jrnFileName As String = String.Format("Jrn{0}.csv", Format(workDate, "yyyy-MM-dd"))
        Dim jrnFileFullName As String = IO.Path.Combine(destFolder, jrnFileName)
        Const tableHeader As String = "Date of Processing;File Name;Type of Exception;Exception Message;Exception Stacktrace" & vbNewLine
        Dim exception_line As String = MakeExceptionLine(exception, fileName)

        Dim lines As New List(Of String)
        lines.Add(exception_line)

        ' Dir returns an empty string when no such file exists, so the header is written only on
        ' first use. Because the header ends with a newline, the appended record starts on the
        ' next row.
        If String.IsNullOrEmpty(Dir(jrnFileFullName, FileAttribute.Normal)) Then
            IO.File.WriteAllText(jrnFileFullName, tableHeader)
        End If

        IO.File.AppendAllLines(jrnFileFullName, lines)
    End Sub

    Private Shared Function MakeExceptionLine(ByVal exception As Exception, ByVal fileName As String) As String
        Dim dateOfProcessing As String = Format(Date.Now, "yyyy-MM-dd HH:mm:ss")
        Dim line As String = String.Format("{0};{1};{2};{3};{4}", dateOfProcessing, fileName, exception.GetType.Name, exception.Message, exception.StackTrace)
        ' Each inner level adds its type name and message to the last column, for up to two
        ' levels.
        If exception.InnerException IsNot Nothing Then
            Dim inner_line As String = String.Format(" Inner Exception {0} Message {1}", exception.InnerException.GetType.Name, exception.InnerException.Message)
            line = line + inner_line
            If exception.InnerException.InnerException IsNot Nothing Then
                Dim inner_line_inner As String = String.Format(" Inner Exception {0} Message {1}", exception.InnerException.InnerException.GetType.Name, exception.InnerException.InnerException.Message)
                line = line + inner_line_inner
            End If
        End If
        ' Stack traces and messages span several lines, so removing CR and LF keeps each exception
        ' on a single CSV row.
        line = line.Replace(vbCr, "").Replace(vbLf, "")
        Return line
    End Function

#End Region

  
End Class
