' Lists the machine's printers through WMI. GetList runs a Win32_Printer query and creates one
' Win32_Printer per result. It fills each public field by reflection, looking up the WMI property
' named like the field and converting that value with ConvertValue. Because of this, any public
' field added to the class needs a WMI property of the same name.
Imports System.Management
Imports System.Reflection


Public Class Win32_Printer
    Public DriverName As String
    Public Location As String
    Public Name As String
    Public [Network] As Boolean
    Public PortName As String
    Public ServerName As String
    Public Status As PrinterStatus
    Public WorkOffline As Boolean
    Public DefaultPrinter As Boolean

    Public Shared Function GetList() As List(Of Win32_Printer)
        Dim wmiQuery As String = "Select * From Win32_Printer"
        Dim searcher As New ManagementObjectSearcher(wmiQuery)
        Dim collection As ManagementObjectCollection = searcher.Get()
        Dim printers As New List(Of Win32_Printer)(collection.Count)
        Dim printer As Win32_Printer

        For Each mgmtObj As ManagementObject In collection
            printer = New Win32_Printer()
            ' DefaultPrinter is read from the WMI property Default, whose name differs from the
            ' field's, so the reflection loop below skips it.
            printer.DefaultPrinter = CBool(mgmtObj("Default"))

            ' loop over all fields on Win32_Printer 
            For Each field As FieldInfo In GetType(Win32_Printer).GetFields()
                ' we populate the DefaultPrinter value elsewhere 
                If field.Name <> "DefaultPrinter" Then
                    ' A field name with no matching WMI property makes the indexer throw. When
                    ' ConvertValue returns Nothing, SetValue leaves value-type fields at their
                    ' default (False or 0).
                    field.SetValue(printer, ConvertValue(mgmtObj(field.Name), field.FieldType))
                End If
            Next

            printers.Add(printer)
        Next
        collection.Dispose()
        searcher.Dispose()

        Const QUERY As String = "Select * from Win32_PrinterConfiguration"

        Dim searcher2 As New ManagementObjectSearcher(QUERY)
        Dim collection2 As ManagementObjectCollection = searcher2.Get()

        Dim value As Object

        For Each mgmtObj As ManagementObject In collection2
            value = mgmtObj("Name")
            value = mgmtObj("Collate")
            value = mgmtObj("Copies")
            value = mgmtObj("DriverVersion")
            value = mgmtObj("Duplex")
            value = mgmtObj("Orientation")
        Next
        collection2.Dispose()
        searcher2.Dispose()

        Return printers
    End Function

    Private Shared Function ConvertValue(ByVal value As Object, ByVal type As Type) As [Object]
        ' A null WMI property returns Nothing, and so does any target type not listed below.
        If value Is Nothing Then
            ' do nothing; return default value 
        ElseIf type Is GetType(DateTime) Then
            Dim dmtfDate As String = value.ToString()
            ' WMI datetimes are DMTF strings, and only the 14 digits before the first '.' are
            ' parsed. A value with no '.' makes Substring(0, -1) throw.
            dmtfDate = dmtfDate.Substring(0, dmtfDate.IndexOf("."))
            Return DateTime.ParseExact(dmtfDate, "yyyyMMddHHmmss", Nothing)
        ElseIf type Is GetType(Long) Then
            Return Convert.ToInt64(value)
        ElseIf type Is GetType(Integer) Then
            Return Convert.ToInt32(value)
        ElseIf type Is GetType(Short) Then
            Return Convert.ToInt16(value)
        ElseIf type Is GetType(Boolean) Then
            Return Convert.ToBoolean(value)
        ElseIf type Is GetType(String) Then
            Return value.ToString()
        ElseIf type Is GetType(PrinterStatus) Then
            ' A numeric value such as 3 parses to Idle, and a number with no matching member still
            ' parses. Text must match a member name exactly.
            Return CType([Enum].Parse(GetType(PrinterStatus), value.ToString()), PrinterStatus)
        End If

        Return Nothing
    End Function
End Class

''' <summary>
''' Printer state as WMI reports it (Win32_Printer.PrinterStatus).
''' </summary>
Public Enum PrinterStatus
    ''' <summary>
    ''' Numbering starts at 1, so the 0 a Status field holds when ConvertValue returns Nothing
    ''' matches no member.
    ''' </summary>
    Other = 1
    Unknown = 2
    Idle = 3
    Printing = 4
    Warmup = 5
    StoppedPrinting = 6
    Offline = 7
End Enum
