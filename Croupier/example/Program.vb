Imports System.Data.OleDb
Imports System.IO

' Draws the question ids of one exam with clsCroupier, by level (method 1) and at random (method 2),
' from a database file made from the schema with a dozen questions of one theme.
Module Program

    Sub Main(ByVal args As String())
        ' With no argument the file goes to the temp folder, for example
        ' <temp>\croupier-example.accdb, and the same connection string then serves both the setup
        ' below and clsCroupier.
        Dim lpArchivo As String = Path.Combine(If(args.Length > 0, args(0), Path.GetTempPath()), "croupier-example.accdb")
        Dim lpCadena As String = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & lpArchivo & ";"

        ' File.Delete does nothing when the file is absent, so the first run works, and later runs
        ' start from an empty file instead of adding twelve more questions to old ones.
        File.Delete(lpArchivo)
        ' Dispose releases the handle that File.Create opened, so no open file handle is left when
        ' the connection opens the file.
        File.Create(lpArchivo).Dispose()
        Using lpConexion As New OleDbConnection(lpCadena)
            lpConexion.Open()
            Using lpComando As New OleDbCommand(File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "schema.sql")), lpConexion)
                lpComando.ExecuteNonQuery()
            End Using
            ' Three questions per level (1 basic ... 4 complex), theme 1, format type 1.
            For lpNivel As Integer = 1 To 4
                For lpCiclo As Integer = 1 To 3
                    ' The four ? placeholders are filled in the order the parameters are added, so
                    ' that order must follow the column list.
                    Using lpComando As New OleDbCommand("INSERT INTO tblQuestion ([idTheme], [QuestionText], [QuestionFormatType], [ComplexityLevel]) VALUES (?, ?, ?, ?)", lpConexion)
                        lpComando.Parameters.AddWithValue("?", 1)
                        lpComando.Parameters.AddWithValue("?", "Question " & lpCiclo & " of level " & lpNivel)
                        lpComando.Parameters.AddWithValue("?", 1)
                        lpComando.Parameters.AddWithValue("?", lpNivel)
                        lpComando.ExecuteNonQuery()
                    End Using
                Next
            Next
        End Using

        Dim lpCroupier As New Croupier.clsCroupier
        lpCroupier.ConnectionString = lpCadena
        lpCroupier.IdMateria = 1
        lpCroupier.Idtema = "1"
        lpCroupier.IdFormatoPregunta = "1"
        ' 6 equals the per-level counts 2 + 2 + 1 + 1, and no count exceeds the three questions
        ' stored at each level.
        lpCroupier.NumPreguntas = 6
        lpCroupier.NumPreguntasBasicas = 2
        lpCroupier.NumPreguntasIntermedias = 2
        lpCroupier.NumPreguntasAvanzadas = 1
        lpCroupier.NumPreguntasComplejas = 1
        lpCroupier.Metodo = 1
        lpCroupier.Inicializa()
        lpCroupier.GeneraExams()
        Console.WriteLine("Method 1 (2 basic, 2 intermediate, 1 advanced, 1 complex): " & lpCroupier.Resultado)

        ' Only the total and the method change here; the per-level counts from the first run stay
        ' set, and Inicializa is called again before the second draw.
        lpCroupier.NumPreguntas = 5
        lpCroupier.Metodo = 2
        lpCroupier.Inicializa()
        lpCroupier.GeneraExams()
        Console.WriteLine("Method 2 (5 at random): " & lpCroupier.Resultado)
    End Sub

End Module
