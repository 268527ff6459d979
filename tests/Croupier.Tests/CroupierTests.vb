Imports System.Data.OleDb
Imports System.IO
Imports Xunit

' clsCroupier on a fresh database made from the schema. Question ids are 1-4 basic, 5-8
' intermediate, 9-10 advanced and 11 complex, all of theme 1, subtheme 1 and format type 1.
Public Class CroupierTests

    ''' <summary>
    ''' Connection string for this test's own database file. Every helper and each clsCroupier built
    ''' by Crupier uses it.
    ''' </summary>
    Private ReadOnly wpCadena As String

    ''' <summary>
    ''' xUnit makes a new instance of the class for each test, so each test starts from its own
    ''' freshly built database.
    ''' </summary>
    Public Sub New()
        ' A GUID in the file name keeps the database of one test apart from every other test's.
        Dim lpArchivo As String = Path.Combine(Path.GetTempPath(), "croupier-" & Guid.NewGuid().ToString("N") & ".accdb")
        ' Creates an empty file at that path and releases its handle at once, before any
        ' connection is opened.
        File.Create(lpArchivo).Dispose()
        wpCadena = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & lpArchivo & ";"
        ' The whole schema script is sent as one command through Ejecuta, with no parameters.
        Ejecuta(File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "schema.sql")))
        ' Each value is the ComplexityLevel of one inserted question, in insertion order. The
        ' fifth value, 2, makes question 5 intermediate.
        For Each lpNivel As Integer In {1, 1, 1, 1, 2, 2, 2, 2, 3, 3, 4}
            AgregaPregunta(lpNivel)
        Next
    End Sub

    ''' <summary>
    ''' Adds the values in order, one per ? placeholder, so prmValores must follow the order of the
    ''' ? marks in prmSQL.
    ''' </summary>
    Private Sub Ejecuta(ByVal prmSQL As String, ParamArray prmValores() As Object)
        Using lpConexion As New OleDbConnection(wpCadena)
            lpConexion.Open()
            Using lpComando As New OleDbCommand(prmSQL, lpConexion)
                For Each lpValor As Object In prmValores
                    lpComando.Parameters.AddWithValue("?", lpValor)
                Next
                lpComando.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Theme and subtheme default to 1, and QuestionFormatType is fixed at 1 in the SQL. A missing
    ''' prmMedia is written as DBNull, not as an empty string.
    ''' </summary>
    Private Sub AgregaPregunta(ByVal prmNivel As Integer, Optional ByVal prmTema As Integer = 1, Optional ByVal prmSubTema As Integer = 1,
                               Optional ByVal prmImagen As Boolean = False, Optional ByVal prmMedia As Object = Nothing)
        Ejecuta("INSERT INTO tblQuestion ([idTheme], [idSubTheme], [QuestionFormatType], [ComplexityLevel], [IncludesImage], [Media]) VALUES (?, ?, 1, ?, ?, ?)",
                prmTema, prmSubTema, prmNivel, prmImagen, If(prmMedia, DBNull.Value))
    End Sub

    ''' <summary>
    ''' Builds a croupier for theme "1" and format type "1". NumPreguntas is set to the sum of the
    ''' four level counts, the total Inicializa expects.
    ''' </summary>
    Private Function Crupier(ByVal prmMetodo As Byte, ByVal prmBasicas As Integer, ByVal prmIntermedias As Integer,
                             ByVal prmAvanzadas As Integer, ByVal prmComplejas As Integer) As Croupier.clsCroupier
        Dim lpCroupier As New Croupier.clsCroupier
        lpCroupier.ConnectionString = wpCadena
        lpCroupier.IdMateria = 1
        ' Idtema and IdFormatoPregunta are strings that hold lists of ids, not single numbers.
        lpCroupier.Idtema = "1"
        lpCroupier.IdFormatoPregunta = "1"
        lpCroupier.NumPreguntasBasicas = prmBasicas
        lpCroupier.NumPreguntasIntermedias = prmIntermedias
        lpCroupier.NumPreguntasAvanzadas = prmAvanzadas
        lpCroupier.NumPreguntasComplejas = prmComplejas
        lpCroupier.NumPreguntas = prmBasicas + prmIntermedias + prmAvanzadas + prmComplejas
        lpCroupier.Metodo = prmMetodo
        Return lpCroupier
    End Function

    ''' <summary>
    ''' Splits Resultado on commas and parses each id. An empty Resultado would make Integer.Parse
    ''' throw, so only non-empty results are passed here.
    ''' </summary>
    Private Shared Function Ids(ByVal prmResultado As String) As Integer()
        Return prmResultado.Split(","c).Select(Function(x) Integer.Parse(x)).ToArray()
    End Function

    <Fact>
    Public Sub Method1DrawsEachLevelAsAsked()
        ' Asks for 2 basic, 3 intermediate, 1 advanced and 1 complex, 7 ids in all. The asserts
        ' then check each level's block in Resultado order.
        Dim lpCroupier = Crupier(1, 2, 3, 1, 1)
        lpCroupier.Inicializa()
        lpCroupier.GeneraExams()

        Dim lpIds = Ids(lpCroupier.Resultado)
        Assert.Equal(0, lpCroupier.NumError)
        Assert.Equal(lpIds.Length, lpIds.Distinct().Count())
        Assert.Equal(2, lpIds.Take(2).Count(Function(x) x >= 1 And x <= 4))
        Assert.Equal(3, lpIds.Skip(2).Take(3).Count(Function(x) x >= 5 And x <= 8))
        Assert.InRange(lpIds(5), 9, 10)
        Assert.Equal(11, lpIds(6))
    End Sub

    <Fact>
    Public Sub Method2DrawsDistinctQuestionsAtRandom()
        ' With every level count at 0 and NumPreguntas at 11, method 2 must return all 11
        ' questions. The ids are sorted before comparing because the order is random.
        Dim lpCroupier = Crupier(2, 0, 0, 0, 0)
        lpCroupier.NumPreguntas = 11
        lpCroupier.Inicializa()
        lpCroupier.GeneraExams()

        Assert.Equal(Enumerable.Range(1, 11), Ids(lpCroupier.Resultado).OrderBy(Function(x) x))
    End Sub

    <Fact>
    Public Sub Inicializa2KeepsAnImageQuestionOnlyWhenItsMediaIsAnImage()
        ' The upper-case .PNG extension is still accepted as an image.
        AgregaPregunta(4, prmImagen:=True, prmMedia:="maps/World.PNG")   ' 12: kept
        AgregaPregunta(4, prmImagen:=True, prmMedia:="notes.txt")        ' 13: left out
        AgregaPregunta(4, prmImagen:=True)                               ' 14: left out
        ' Asks for two complex questions. Only question 11, which has no image flag, and question
        ' 12 qualify.
        Dim lpCroupier = Crupier(1, 0, 0, 0, 2)
        lpCroupier.Inicializa2()
        lpCroupier.GeneraExams()
        Assert.Equal({11, 12}, Ids(lpCroupier.Resultado).OrderBy(Function(x) x))

        lpCroupier.NumPreguntasComplejas = 3
        lpCroupier.NumPreguntas = 3
        lpCroupier.Inicializa2()
        lpCroupier.GeneraExams()
        ' Asking for three complex questions when only two qualify gives NumError 4, the number of
        ' the complex level.
        Assert.Equal(4, lpCroupier.NumError)
    End Sub

    <Fact>
    Public Sub CambiaPreguntaReplacesTheQuestionInResultado()
        Dim lpCroupier = Crupier(1, 1, 0, 0, 1)
        lpCroupier.Inicializa()
        lpCroupier.GeneraExams()
        Dim lpBasica = Ids(lpCroupier.Resultado)(0)

        ' Question 11 is swapped for 99 in place. With basic id b, Resultado goes from "b,11" to
        ' "b,99".
        lpCroupier.CambiaPregunta(11, 99)
        Assert.Equal(lpBasica & ",99", lpCroupier.Resultado)
    End Sub

    <Fact>
    Public Sub ABadSetupThrowsBeforeAnyQuery()
        Dim lpSinCadena = Crupier(1, 1, 0, 0, 0)
        lpSinCadena.ConnectionString = ""
        Assert.Equal("The Connection String is Incorrect", Assert.Throws(Of ApplicationException)(Sub() lpSinCadena.Inicializa()).Message)

        Dim lpSinMateria = Crupier(1, 1, 0, 0, 0)
        lpSinMateria.IdMateria = 0
        Assert.Equal("The Subject is Incorrect", Assert.Throws(Of ApplicationException)(Sub() lpSinMateria.Inicializa2()).Message)

        Dim lpSinTema = Crupier(1, 1, 0, 0, 0)
        lpSinTema.Idtema = ""
        Assert.Equal("The Theme/Subtheme is Incorrect", Assert.Throws(Of ApplicationException)(Sub() lpSinTema.Inicializa()).Message)

        Dim lpDescuadre = Crupier(1, 1, 0, 0, 0)
        ' NumPreguntas 2 against a level sum of 1 is the distribution mismatch.
        lpDescuadre.NumPreguntas = 2
        Assert.StartsWith("The question distribution", Assert.Throws(Of ApplicationException)(Sub() lpDescuadre.Inicializa()).Message)

        Dim lpSinMetodo = Crupier(0, 1, 0, 0, 0)
        lpSinMetodo.Metodo = 3
        Assert.Equal("No such Method for Exam Generation", Assert.Throws(Of ApplicationException)(Sub() lpSinMetodo.Inicializa()).Message)
    End Sub

    <Fact>
    Public Sub NumErrorNamesTheLevelThatRanOut()
        Dim lpPorNivel = Crupier(1, 1, 1, 3, 0)
        lpPorNivel.Inicializa()
        lpPorNivel.GeneraExams()
        ' Three advanced questions are asked for, but only 9 and 10 exist, so NumError is 3, the
        ' advanced level.
        Assert.Equal(3, lpPorNivel.NumError)

        ' A reload for a theme with no questions keeps nothing of the last load.
        lpPorNivel.Idtema = "3"
        lpPorNivel.Inicializa()
        lpPorNivel.GeneraExams()
        ' Theme 3 has no questions, so the basic level runs out first and NumError is 1. Resultado
        ' is empty, so Ids is not used on it.
        Assert.Equal(1, lpPorNivel.NumError)
        Assert.Equal("", lpPorNivel.Resultado)
    End Sub

    <Fact>
    Public Sub SubthemeTakesPrecedenceOverTheme()
        ' Both questions sit in theme 2 while Idtema stays "1". Getting exactly 12 and 13 back
        ' shows the subtheme filter replaced the theme filter.
        AgregaPregunta(1, prmTema:=2, prmSubTema:=2)    ' 12
        AgregaPregunta(3, prmTema:=2, prmSubTema:=2)    ' 13
        Dim lpCroupier = Crupier(2, 0, 0, 0, 0)
        lpCroupier.IdSubTema = "2"
        lpCroupier.NumPreguntas = 2
        lpCroupier.Inicializa()
        lpCroupier.GeneraExams()

        Assert.Equal({12, 13}, Ids(lpCroupier.Resultado).OrderBy(Function(x) x))
    End Sub

    <Fact>
    Public Sub OutOfUseAndReadingQuestionsAreLeftOut()
        AgregaPregunta(1, prmTema:=2)    ' 12: retired
        AgregaPregunta(1, prmTema:=2)    ' 13: part of a reading
        AgregaPregunta(1, prmTema:=2)    ' 14
        ' Question 12 is retired and question 13 is tied to a reading, leaving 14 as the only one
        ' in theme 2 that can be drawn.
        Ejecuta("UPDATE tblQuestion SET [OutOfUse] = TRUE WHERE [idQuestion] = 12")
        Ejecuta("INSERT INTO tblReading_Question ([idReading], [idQuestion]) VALUES (1, 13)")
        Dim lpCroupier = Crupier(2, 0, 0, 0, 0)
        lpCroupier.Idtema = "2"
        lpCroupier.NumPreguntas = 1
        lpCroupier.Inicializa()
        lpCroupier.GeneraExams()
        Assert.Equal("14", lpCroupier.Resultado)

        lpCroupier.NumPreguntas = 2
        lpCroupier.Inicializa()
        lpCroupier.GeneraExams()
        ' Two questions are asked for when one is available, so NumError is 1.
        Assert.Equal(1, lpCroupier.NumError)

        Dim lpConImagen = Crupier(2, 0, 0, 0, 0)
        lpConImagen.Idtema = "2"
        lpConImagen.NumPreguntas = 2
        ' Inicializa2 over the same theme reports the shortage as 1 as well.
        lpConImagen.Inicializa2()
        lpConImagen.GeneraExams()
        Assert.Equal(1, lpConImagen.NumError)
    End Sub

    <Fact>
    Public Sub TextItemsInTheListsAreQuotedSafely()
        Dim lpCroupier = Crupier(2, 0, 0, 0, 0)
        ' A quote inside a list item breaks nothing, and " 01" still selects theme 1, since all 11
        ' questions come back.
        lpCroupier.Idtema = " 01, O'Neil"
        lpCroupier.IdFormatoPregunta = "1,'2', x"
        lpCroupier.NumPreguntas = 11
        lpCroupier.Inicializa()
        lpCroupier.GeneraExams()

        Assert.Equal(Enumerable.Range(1, 11), Ids(lpCroupier.Resultado).OrderBy(Function(x) x))
    End Sub

End Class
