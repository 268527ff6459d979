''' <summary>
''' Keeps the database location and the OleDb connection string shared by the data classes, such as
''' clsExamStudentCol.LoadBy. Callers set DataBasePath and DataBaseName, then call Inicialize, which
''' builds the connection string only when the combined path names an existing file and otherwise
''' leaves it empty.
''' </summary>
Public Module clsGeneral
    Private wpConnectionString As String
    Private wpDataBasePath As String
    Private wpDataBaseName As String

#Region "Properties definition"
    Public Property ConnectionString() As String
        Get
            Return (wpConnectionString)
        End Get
        Set(ByVal value As String)
            wpConnectionString = value
        End Set
    End Property
    Public Property DataBasePath() As String
        Get
            Return (wpDataBasePath)
        End Get
        Set(ByVal value As String)
            ' A trailing directory separator is appended if missing, so DataBasePath & DataBaseName
            ' forms a full path. A Nothing or empty value throws here.
            If value.Chars(Len(Trim(value)) - 1) <> IO.Path.DirectorySeparatorChar Then
                wpDataBasePath = value & IO.Path.DirectorySeparatorChar
            Else
                wpDataBasePath = value
            End If
        End Set
    End Property
    Public Property DataBaseName() As String
        Get
            Return (wpDataBaseName)
        End Get
        Set(ByVal value As String)
            wpDataBaseName = value
        End Set
    End Property
#End Region

#Region "Inicialize General Parameters Definition"
    Public Sub Inicialize()
        Try
            ' Any error from the file check or string building is replaced by a generic exception
            ' that does not carry the original as InnerException.
            If IO.File.Exists(DataBasePath & DataBaseName) = True Then
                wpConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;" _
                                             & "Data Source=" & DataBasePath & wpDataBaseName & ";" _
                                             & "Jet OLEDB:Database Password= YOUR_DATABASE_PASSWORD;"
            Else
                wpConnectionString = ""
            End If
        Catch ex As Exception
            Throw New Exception("Error while starting GarneTo General Parameters")
        End Try
    End Sub
#End Region

    Public Function FormatDateYYYYMMDDHHmmss(ByVal prmdate As Date) As String
        ' Parts are joined without zero padding, so a single-digit month, day, hour, minute or
        ' second appears as one digit and the text's length varies.
        Return (prmdate.Year & "/" & prmdate.Month & "/" & prmdate.Day & " " & prmdate.TimeOfDay.Hours & ":" & prmdate.TimeOfDay.Minutes & ":" & prmdate.TimeOfDay.Seconds)
    End Function
End Module
