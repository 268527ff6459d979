' Maps one row of tblClass_EvaluationCategory, which links a class to an evaluation category with
' a number, a process code and a weight, onto this object through OleDb. Save, Load, Update and
' Delete each open their own connection from clsGeneral.ConnectionString, run one parameterized
' command and close it again. When a call fails, it rethrows the error prefixed with the type and
' method name. Load, Update and Delete find the row by all three ids, so Id, _Class.Id and
' EvaluationCategory.Id must be set before they are called. Save inserts a row and then sets Id
' from the table's highest key. Load also fills the related class and category objects.
Imports System.Data.OleDb

Public Class clsClass_EvaluationCategory
#Region "Field"
    'Primary Key Fields -------------------------------------------'
    Private wpIdClass_EvaluationCategory As UInteger
    'Foreign Key Fields ------------------------------------------'
    Private wpClass As clsClass
    Private wpEvaluationCategory As clsEvaluationCategory
    'Other Fields -------------------------------------------------'
    Private wpNumber As UInteger
    ''' <summary>
    ''' Only the Process setter checks the range 1 to 3. The constructor, Dispose and Load write
    ''' this field directly, so it can hold 0 or any stored value.
    ''' </summary>
    Private wpProcess As Short
    ''' <summary>
    ''' The setter keeps this between 0 and 100 inclusive, but Load writes the stored value without
    ''' that check.
    ''' </summary>
    Private wpWeight As Double
    'SQL Fields ---------------------------------------------------'
    Private wpSelectCMD As String = " SELECT [IdClass_EvaluationCategory]  ,      [IdClass]  ,      [IdEvaluationCategory]  ,      [Number]  ,      [Process]  ,      [Weight]  FROM    tblClass_EvaluationCategory  WHERE  [IdClass] = ?  AND    [IdEvaluationCategory] = ?  AND    [IdClass_EvaluationCategory] = ? "

    ''' <summary>
    ''' The key column is not in the column list, so its value comes from the table. Save reads it
    ''' back afterwards with wpSelectMax.
    ''' </summary>
    Private wpInsertCMD As String = " INSERT INTO   tblClass_EvaluationCategory              ( [IdClass]  ,             [IdEvaluationCategory]  ,             [Number]  ,             [Process]  ,             [Weight] )  VALUES      ( ?, ?, ?, ?, ? ) "

    Private wpUpDateCMD As String = " UPDATE  tblClass_EvaluationCategory  SET    [Number] = ?  ,      [Process] = ?  ,      [Weight] = ?  WHERE  [IdClass] = ?  AND    [IdEvaluationCategory] = ?  AND    [IdClass_EvaluationCategory] = ? "

    Private wpDeleteCMD As String = " DELETE FROM tblClass_EvaluationCategory  WHERE      [IdClass] = ?  AND        [IdEvaluationCategory] = ?  AND        [IdClass_EvaluationCategory] = ? "

    ''' <summary>
    ''' The alias keeps the result column named idClass_EvaluationCategory, which is the name Save
    ''' looks up on the reader.
    ''' </summary>
    Private wpSelectMax As String = " SELECT MAX(C_EC.[idClass_EvaluationCategory]) As [idClass_EvaluationCategory]  FROM   tblClass_EvaluationCategory As C_EC "
#End Region
#Region "Properties"
    Public Property Id() As UInteger
        Get
            Return wpIdClass_EvaluationCategory
        End Get
        Set(ByVal pIdClass_EvaluationCategory As UInteger)
            wpIdClass_EvaluationCategory = pIdClass_EvaluationCategory
        End Set
    End Property
    Public Property _Class() As clsClass
        Get
            Return wpClass
        End Get
        Set(ByVal pClass As clsClass)
            wpClass = pClass
        End Set
    End Property
    Public Property EvaluationCategory() As clsEvaluationCategory
        Get
            Return wpEvaluationCategory
        End Get
        Set(ByVal pEvaluationCategory As clsEvaluationCategory)
            wpEvaluationCategory = pEvaluationCategory
        End Set
    End Property
    Public Property Number() As UInteger
        Get
            Return wpNumber
        End Get
        Set(ByVal pNumber As UInteger)
            wpNumber = pNumber
        End Set
    End Property
    Public Property Process() As Short
        Get
            Return wpProcess
        End Get
        Set(ByVal value As Short)
            ' For example, 3 is accepted, while 0 or 4 throws, and the field keeps its old value.
            If (value >= 1) And (value <= 3) Then
                wpProcess = value
            Else
                Throw New Exception("Only are allowed values between 1 to 3")
            End If
        End Set
    End Property
    Public Property Weight() As Double
        Get
            Return wpWeight
        End Get
        Set(ByVal value As Double)
            ' For example, 100 is accepted, while 100.5 or -1 throws.
            If (value >= 0) And (value <= 100) Then
                wpWeight = value
            Else
                Throw New Exception("Only are allowed values between 0 to 100")
            End If
        End Set
    End Property
#End Region
#Region "Constructors and Destructors"
    ''' <summary>
    ''' Both related objects are created here, so reading _Class.Id or EvaluationCategory.Id works
    ''' unless a caller assigns Nothing.
    ''' </summary>
    Public Sub New()
        wpIdClass_EvaluationCategory = 0
        wpClass = New clsClass
        wpEvaluationCategory = New clsEvaluationCategory
        wpNumber = 0
        wpProcess = 0
        wpWeight = 0
    End Sub
    ''' <summary>
    ''' Releases nothing. It restores the same state the constructor sets. Load calls it on failure
    ''' so that no half-read row is left behind.
    ''' </summary>
    Public Sub Dispose()
        wpIdClass_EvaluationCategory = 0
        wpClass = New clsClass
        wpEvaluationCategory = New clsEvaluationCategory
        wpNumber = 0
        wpProcess = 0
        wpWeight = 0
    End Sub
#End Region
#Region "Methods"
    ''' <summary>
    ''' Returns the new key and also stores it in Id.
    ''' </summary>
    Public Function Save() As UInteger
        Dim lIdClass_EvaluationCategory As UInteger = 0
        Dim lSQLCmd As String = wpInsertCMD
        Dim lConnection As New OleDbConnection(clsGeneral.ConnectionString)
        Dim lCommand As New OleDbCommand(lSQLCmd, lConnection)
        ' OleDb binds ? placeholders by position and ignores these names, so the order of the
        ' added parameters must match the INSERT column list. CInt throws an overflow for an id
        ' above Integer.MaxValue.
        lCommand.Parameters.AddWithValue("@IdClass", CInt(wpClass.Id))
        lCommand.Parameters.AddWithValue("@IdEvaluationCategory", CInt(wpEvaluationCategory.Id))
        lCommand.Parameters.AddWithValue("@Number", CInt(wpNumber))
        lCommand.Parameters.AddWithValue("@Process", wpProcess)
        lCommand.Parameters.AddWithValue("@Weight", wpWeight)
        Dim lReader As OleDbDataReader
        Try
            lConnection.Open()
            lCommand.CommandType = CommandType.Text
            lCommand.ExecuteNonQuery()
            lCommand.Dispose()

            ' This reuses the connection that is still open. The key is taken as the highest one
            ' in the whole table right after the insert.
            lSQLCmd = wpSelectMax
            lCommand = New OleDbCommand(lSQLCmd, lConnection)
            lReader = lCommand.ExecuteReader
            With lReader
                ' MAX yields a single row, so this loop runs once.
                Do While .Read
                    lIdClass_EvaluationCategory = .Item("idClass_EvaluationCategory")
                    wpIdClass_EvaluationCategory = lIdClass_EvaluationCategory
                Loop
            End With
            lReader.Close()
            lReader = Nothing
            lConnection.Close()
            lConnection.Dispose()
            lConnection = Nothing
            Return lIdClass_EvaluationCategory
        Catch ex As Exception
            lReader = Nothing
            lCommand.Dispose()
            If lConnection.State = ConnectionState.Open Then lConnection.Close()
            lConnection.Dispose()
            lConnection = Nothing
            ' The original exception stays as InnerException, and its message gets a prefix such
            ' as "clsClass_EvaluationCategory.Save: ".
            Throw New Exception(MyClass.GetType.ToString & ".Save: " & ex.Message, ex)
        End Try
    End Function
    ''' <summary>
    ''' If no row matches all three ids, the loop body never runs and every field keeps its current
    ''' value without any error.
    ''' </summary>
    Public Sub Load()
        Dim lSQLCmd As String = wpSelectCMD
        Dim lConnection As New OleDbConnection(clsGeneral.ConnectionString)
        Dim lCommand As New OleDbCommand(lSQLCmd, lConnection)
        lCommand.Parameters.AddWithValue("@IdClass", CInt(wpClass.Id))
        lCommand.Parameters.AddWithValue("@IdEvaluationCategory", CInt(wpEvaluationCategory.Id))
        lCommand.Parameters.AddWithValue("@IdClass_EvaluationCategory", CInt(wpIdClass_EvaluationCategory))
        Dim lReader As OleDbDataReader
        Try
            lConnection.Open()
            lCommand.CommandType = CommandType.Text
            lReader = lCommand.ExecuteReader
            With lReader
                Do While .Read
                    ' A null column becomes 0. The implicit conversion from the reader value
                    ' depends on VB's non-strict conversion.
                    wpIdClass_EvaluationCategory = IIf(IsDBNull(.Item("IdClass_EvaluationCategory")), 0, .Item("IdClass_EvaluationCategory"))
                    If Not IsDBNull(.Item("IdClass")) Then
                        wpClass.Id = .Item("IdClass")
                        ' Fills the related object by its own Load while this reader is still
                        ' open, so its other properties match the stored id.
                        wpClass.Load()
                    End If
                    If Not IsDBNull(.Item("IdEvaluationCategory")) Then
                        wpEvaluationCategory.Id = .Item("IdEvaluationCategory")
                        wpEvaluationCategory.Load()
                    End If
                    wpNumber = IIf(IsDBNull(.Item("Number")), 0, .Item("Number"))
                    ' Assigning fields directly skips the Process and Weight setter checks, so
                    ' out-of-range stored values load without error.
                    wpProcess = IIf(IsDBNull(.Item("Process")), 0, .Item("Process"))
                    wpWeight = IIf(IsDBNull(.Item("Weight")), 0.0, .Item("Weight"))
                Loop
            End With

            lReader.Close()
            lReader = Nothing
            lConnection.Close()
            lConnection.Dispose()
            lConnection = Nothing
        Catch ex As Exception
            ' Runs before the rethrow, so after a failed Load the object holds defaults instead of
            ' partial data.
            Dispose()
            lReader = Nothing
            lCommand.Dispose()
            If lConnection.State = ConnectionState.Open Then lConnection.Close()
            lConnection.Dispose()
            lConnection = Nothing
            Throw New Exception(MyClass.GetType.ToString & ".Load: " & ex.Message, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Only Number, Process and Weight are written. The parameters are added in SET order first,
    ''' then the three ids for the WHERE clause, because binding is positional. If no row matches,
    ''' nothing changes and no error is raised.
    ''' </summary>
    Public Sub Update()
        Dim lSQLCmd As String = wpUpDateCMD
        Dim lConnection As New OleDbConnection(clsGeneral.ConnectionString)
        Dim lCommand As New OleDbCommand(lSQLCmd, lConnection)
        lCommand.Parameters.AddWithValue("@Number", CInt(wpNumber))
        lCommand.Parameters.AddWithValue("@Process", wpProcess)
        lCommand.Parameters.AddWithValue("@Weight", wpWeight)
        lCommand.Parameters.AddWithValue("@IdClass", CInt(wpClass.Id))
        lCommand.Parameters.AddWithValue("@IdEvaluationCategory", CInt(wpEvaluationCategory.Id))
        lCommand.Parameters.AddWithValue("@IdClass_EvaluationCategory", CInt(wpIdClass_EvaluationCategory))
        Try
            lConnection.Open()
            lCommand.CommandType = CommandType.Text
            lCommand.ExecuteNonQuery()
            lCommand.Dispose()
            lConnection.Close()
            lConnection.Dispose()
            lConnection = Nothing
        Catch ex As Exception
            lCommand.Dispose()
            If lConnection.State = ConnectionState.Open Then lConnection.Close()
            lConnection.Dispose()
            lConnection = Nothing
            ' The prefix here is spelled ".UpDate", which differs from the method name.
            Throw New Exception(MyClass.GetType.ToString & ".UpDate: " & ex.Message, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Removes only the row matching all three ids. The object's fields stay unchanged after
    ''' deletion, and if no row matches, no error is raised.
    ''' </summary>
    Public Sub Delete()
        Dim lSQLCmd As String = wpDeleteCMD
        Dim lConnection As New OleDbConnection(clsGeneral.ConnectionString)
        Dim lCommand As New OleDbCommand(lSQLCmd, lConnection)
        lCommand.Parameters.AddWithValue("@IdClass", CInt(wpClass.Id))
        lCommand.Parameters.AddWithValue("@IdEvaluationCategory", CInt(wpEvaluationCategory.Id))
        lCommand.Parameters.AddWithValue("@IdClass_EvaluationCategory", CInt(wpIdClass_EvaluationCategory))
        Try
            lConnection.Open()
            lCommand.CommandType = CommandType.Text
            lCommand.ExecuteNonQuery()
            lCommand.Dispose()
            lConnection.Close()
            lConnection.Dispose()
            lConnection = Nothing
        Catch ex As Exception
            lCommand.Dispose()
            If lConnection.State = ConnectionState.Open Then lConnection.Close()
            lConnection.Dispose()
            lConnection = Nothing
            Throw New Exception(MyClass.GetType.ToString & ".Delete: " & ex.Message, ex)
        End Try
    End Sub
#End Region
#Region "SubClasses"

#End Region

End Class
