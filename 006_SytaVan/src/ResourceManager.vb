Imports System.Collections.Generic
Imports System.IO
Imports System.Text.RegularExpressions

Public Class ResourceManager

  Private resourceFileName As String
  Private className As String
  Private Shared placeholderRegex As New Regex("\|[^\|]*\|")

  Private Shared dsTranslation As New System.Data.DataSet()
  Public Sub New(ByVal resourceFileName As String, ByVal className As String)
    Me.resourceFileName = resourceFileName

    ' Any file whose name contains BN__TABE is always read as class FRM__TABE, whatever class is
    ' passed.
    If resourceFileName.Contains("BN__TABE") Then
      Me.className = "FRM__TABE"
    Else
      Me.className = className
    End If
  End Sub
  Public Function ReadClassComponents() As Dictionary(Of String, String)

    ' carica translationResult con (key,value)=(nome del componente,valore del Text)
    Dim translationResult As New Dictionary(Of String, String)()
    Dim componentId As String = ""

    ' se il tracciato non viene caricato, ritorna un dictionary vuoto
    If Not LoadFile(resourceFileName) Then
      Return translationResult
    End If

    ' il filtro viene usato per cercare nel dataSet
    ' tutte le righe relative alla classe che viene tradotta
    Dim rowsResult() As DataRow = dsTranslation.Tables(resourceFileName).Select("field LIKE '" & className.Replace("'", "''") & ".%'")

    For i As Integer = 0 To rowsResult.Length - 1

      ' la proprietà field è strutturata così:  NOMECLASSE.resource.NOMECONTROLLO.valore
      componentId = CStr(rowsResult(i)("field")).Split(New Char() {"."c})(1)

      ' cerca se per lo stesso componente è già stato memorizzato il valore
      If Not translationResult.ContainsKey(componentId) Then
        translationResult.Add(componentId, CStr(rowsResult(i)("trans")))
      End If
    Next i

    Return translationResult
  End Function

  Public Shared Function ReadMessageFromFile(ByVal resourceFileName As String, ByVal messageID As String, ByVal message As String) As String
    Dim translation As String = message ' default
    Dim messageNameRow() As DataRow
    Dim messageString As String
    Try
      If Not LoadFile(resourceFileName) Then Return translation ' se il file è stato già letto non rifà la load

      ' The ID may appear anywhere in the key, and only the first matching row is used.
      messageNameRow = dsTranslation.Tables(resourceFileName).Select("field LIKE '%" & messageID.Replace("'", "''") & "%'")

      If messageNameRow.Length > 0 Then
        messageString = CStr(messageNameRow(0)("trans"))

        ' se viene solamente aggiunto un ID la classe (ad esempio LIB.ERRORMsg) ritorna il messaggio base
        If messageString.Equals(Regex.Match(messageString, "\d{18}").ToString()) Then
          translation = ReadMessageFromFile(resourceFileName, messageString, message)
        Else
          ' caso base: il messaggio viene formattato e volendo viene anche sostituito
          ' il NEW_LINE con un "carriage return"
          translation = FillTemplate(message, messageString)
        End If
        Return translation
      End If
    Catch ex As Exception

    End Try
    Return translation
  End Function

  ''' <summary>
  ''' messageString is the caller's text, whose |...| segments become {0}, {1}... in template.
  ''' Example: "Row |5| missing" with "Riga {0} mancante" gives "Riga 5 mancante". If template uses
  ''' more indices than there are segments, String.Format throws, and ReadMessageFromFile then
  ''' returns the untranslated message.
  ''' </summary>
  Public Shared Function FillTemplate(ByVal messageString As String, ByVal template As String) As String
    Dim valuesAddedDynamically As New List(Of String)()
    Dim placeholders As MatchCollection = placeholderRegex.Matches(messageString)
    Dim i As Integer

    For i = 0 To placeholders.Count - 1
      ' Clears the | for further use both for 1-2 column query result splitting
      valuesAddedDynamically.Add(New Regex("\|").Replace(placeholders(i).Value, "", 2))
    Next i
    ' riempe il template con le variabili dinamiche inserite
    messageString = String.Format(template, valuesAddedDynamically.ToArray())
    ' carriage return variable in template
    messageString = Regex.Replace(messageString, "NEW_LINE", vbCr).Trim()
    Return messageString
  End Function

  Public Shared Function LoadFile(ByVal resourceFileName As String) As Boolean
    Dim dtTranslation As DataTable
    Dim line() As String
    Dim fileContent As String
    Dim stream As StreamReader

    Try
      ' Tables are cached per file path in the shared DataSet, so a file is read once and later
      ' edits to it are not seen.
      If Not dsTranslation.Tables.Contains(resourceFileName) Then

        If System.IO.File.Exists(resourceFileName) Then

          ' creates the datatable schema
          dtTranslation = New DataTable()
          dtTranslation.Columns.Add("field", GetType(String))
          dtTranslation.Columns.Add("trans", GetType(String))
          dtTranslation.TableName = resourceFileName

          ' reads line by line the properties file and fill the DataTable
          stream = New StreamReader(resourceFileName, System.Text.Encoding.Default)

          fileContent = stream.ReadLine
          While (Not fileContent Is Nothing)
            ' Only the first '=' splits, so values may contain '='. Lines without '=' are skipped.
            line = fileContent.Split(New Char() {"="c}, 2)
            If line.Length >= 2 Then dtTranslation.Rows.Add(New Object() {line(0), line(1)})

            fileContent = stream.ReadLine
          End While
          stream.Close()

          ' accept row modifications
          dtTranslation.AcceptChanges()

          ' add the DataTable to the DataSet
          dsTranslation.Tables.Add(dtTranslation.Copy)

          Return True

        Else
          Return False
        End If

      Else
        Return True
      End If

    Catch ex As Exception
      ' On a read error nothing is cached, so the next call tries the file again.
      Return False
    End Try

    Return False
  End Function

End Class
