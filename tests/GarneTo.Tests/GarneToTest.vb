Imports System.Data.OleDb
Imports System.IO
Imports Xunit

' clsGeneral holds one connection string for the whole library, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test starts on a fresh database file made from the schema, opened as a caller opens it:
''' clsGeneral.DataBasePath and DataBaseName, then Inicialize.
''' </summary>
Public MustInherit Class GarneToTest

    Protected ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "garneto-" & Guid.NewGuid().ToString("N"))

    Protected Sub New()
        Directory.CreateDirectory(Folder)
        File.Create(Path.Combine(Folder, "exams.accdb")).Dispose()
        clsGeneral.ConnectionString = "Data Source=" & Path.Combine(Folder, "exams.accdb")
        Exec(File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "schema.sql")))
        clsGeneral.DataBasePath = Folder
        clsGeneral.DataBaseName = "exams.accdb"
        clsGeneral.Inicialize()
    End Sub

    ''' <summary>Runs one statement of the test's own, values bound in order, for the rows GarneTo has no writer for.</summary>
    Protected Shared Function Exec(ByVal sql As String, ParamArray values() As Object) As Integer
        Using cn As New OleDbConnection(clsGeneral.ConnectionString)
            cn.Open()
            Using cmd As New OleDbCommand(sql, cn)
                For Each value As Object In values
                    cmd.Parameters.AddWithValue("?", value)
                Next
                Return cmd.ExecuteNonQuery()
            End Using
        End Using
    End Function

    ''' <summary>Runs a call under a culture that writes decimals with a comma, as a Spanish desktop does.</summary>
    Protected Shared Sub WithDecimalComma(ByVal action As Action)
        Dim culture = Globalization.CultureInfo.CurrentCulture
        Globalization.CultureInfo.CurrentCulture = New Globalization.CultureInfo("es-ES")
        Try
            action()
        Finally
            Globalization.CultureInfo.CurrentCulture = culture
        End Try
    End Sub

    ''' <summary>Reads one value back with the test's own query.</summary>
    Protected Shared Function Scalar(ByVal sql As String) As Object
        Using cn As New OleDbConnection(clsGeneral.ConnectionString)
            cn.Open()
            Using cmd As New OleDbCommand(sql, cn)
                Dim reader = cmd.ExecuteReader()
                Return If(reader.Read(), reader("value"), Nothing)
            End Using
        End Using
    End Function

    Protected Shared Function NewSubject(ByVal name As String) As UInteger
        Dim subject As New clsSubject
        subject.SubjectName = name
        Return subject.Save()
    End Function

    Protected Shared Function NewTheme(ByVal idSubject As UInteger, ByVal name As String) As UInteger
        Dim theme As New clsTheme
        theme.ThemeName = name
        theme.Subject.Id = idSubject
        Return theme.Save()
    End Function

    Protected Shared Function NewSubtheme(ByVal idTheme As UInteger, ByVal name As String) As UInteger
        Dim subtheme As New clsSubtheme
        subtheme.SubthemeName = name
        subtheme.Theme.Id = idTheme
        Return subtheme.Save()
    End Function

    ''' <summary>Stores a question as the question editor would; returns its id.</summary>
    Protected Shared Function NewQuestion(ByVal idTheme As UInteger, ByVal idSubtheme As UInteger, ByVal level As Integer,
                                          Optional ByVal text As String = "Question", Optional ByVal formatType As Integer = 1,
                                          Optional ByVal includesImage As Boolean = False, Optional ByVal media As String = "",
                                          Optional ByVal idReference As UInteger = 0) As UInteger
        Exec("INSERT INTO tblQuestion ([idTheme], [idSubTheme], [idReference], [QuestionText], [QuestionFormatType], [ComplexityLevel], [IncludesImage], [Media]) VALUES (?, ?, ?, ?, ?, ?, ?, ?)",
             idTheme, idSubtheme, idReference, text, formatType, level, includesImage, media)
        Return CUInt(Scalar("SELECT MAX([idQuestion]) AS value FROM tblQuestion"))
    End Function

End Class
