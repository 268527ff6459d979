' Holds a typed list of class-to-evaluation-category links and fills it from
' tblClass_EvaluationCategory through OLE DB. Load appends every row of the table, while LoadBy
' appends only the rows that match the filters the caller switches on. The write-only properties
' store the filter values that LoadBy reads, so each one must be set before LoadBy is called with
' the matching flag. Both loaders add to whatever the list already holds. The overridden
' CollectionBase hooks let only exact clsClass_EvaluationCategory instances into the list.
Imports System.Data.OleDb
Public Class clsClass_EvaluationCategoryCol

    Inherits CollectionBase

#Region " Propiedades "
    ''' <summary>
    ''' These fields are filter values read only by LoadBy. The write-only properties below set
    ''' them, and New starts them all at 0.
    ''' </summary>
    Private wpIdCLass_EvaluationCategory As UInt32
    Private wpIdClass As UInt32
    Private wpIdEvaluationCategory As UInt32
    Private wpNumber As UInt32
    Private wpProcess As Int16
    ''' <summary>
    ''' wpWeightDOWN and wpWeightUP are the two ends of the Weight range LoadBy tests with BETWEEN,
    ''' and both ends are included. The Weight column has no single-value filter.
    ''' </summary>
    Private wpWeightDOWN As Double
    Private wpWeightUP As Double

#End Region

    ''' <summary>
    ''' Default indexer, so items are read as col(i). The cast relies on the element type, which the
    ''' OnSet and OnValidate checks enforce.
    ''' </summary>
    Default Public Property Item(ByVal index As Integer) As clsClass_EvaluationCategory

        Get
            Return CType(List(index), clsClass_EvaluationCategory)
        End Get
        Set(ByVal value As clsClass_EvaluationCategory)
            List(index) = value
        End Set

    End Property

    ''' <summary>
    ''' Returns the zero-based position the underlying list reports for the new item.
    ''' </summary>
    Public Function Add(ByVal value As clsClass_EvaluationCategory) As Integer
        Return (List.Add(value))
    End Function

    Public Function indexof(ByVal value As clsClass_EvaluationCategory) As Integer
        Return (List.IndexOf(value))
    End Function

    Public Sub Remove(ByVal value As clsClass_EvaluationCategory)
        List.Remove(value)
    End Sub

    Public Function Contains(ByVal Value As clsClass_EvaluationCategory) As Boolean
        Return (List.Contains(Value))
    End Function

    ''' <summary>
    ''' Compares the runtime type for exact equality with the type looked up by its full name.
    ''' Because of this, even a subclass of clsClass_EvaluationCategory is rejected.
    ''' </summary>
    Protected Overrides Sub OnInsert(ByVal index As Integer, ByVal value As Object)
        If value.GetType IsNot _
        Type.GetType("GarneTo.clsClass_EvaluationCategory") Then
            Throw New ArgumentException _
                ("Value must be of type clsClass_EvaluationCategory.", "value")
        End If
    End Sub

    Protected Overrides Sub OnRemove(ByVal index As Integer, ByVal value As Object)
        If value.GetType IsNot _
        Type.GetType("GarneTo.clsClass_EvaluationCategory") Then
            Throw New ArgumentException _
                ("Value must be of type clsClass_EvaluationCategory.", "value")
        End If
    End Sub

    Protected Overrides Sub OnSet(ByVal index As Integer, ByVal oldValue As Object, ByVal newValue As Object)
        If newValue.GetType IsNot _
        Type.GetType("GarneTo.clsClass_EvaluationCategory") Then
            Throw New ArgumentException _
                ("newValue must be of type clsClass_EvaluationCategory.", "newValue")
        End If
    End Sub

    ''' <summary>
    ''' CollectionBase calls this before every add, insert, removal and indexer set, so this check
    ''' covers each path. A Nothing value fails at value.GetType with a NullReferenceException
    ''' rather than this ArgumentException.
    ''' </summary>
    Protected Overrides Sub OnValidate(ByVal value As Object)
        If value.GetType IsNot _
        Type.GetType("GarneTo.clsClass_EvaluationCategory") Then
            Throw New ArgumentException _
                ("value must be of type clsClass_EvaluationCategory.")
        End If
    End Sub

    ''' <summary>
    ''' The value reaches the database only as the [IdClass_EvaluationCategory] filter, when LoadBy
    ''' is called with its first flag True.
    ''' </summary>
    Public WriteOnly Property Id() As UInt32
        Set(value As UInt32)
            wpIdCLass_EvaluationCategory = value
        End Set
    End Property
    Public WriteOnly Property IdClass() As UInt32
        Set(value As UInt32)
            wpIdClass = value
        End Set
    End Property
    Public WriteOnly Property IdEvaluationCategory() As UInt32
        Set(value As UInt32)
            wpIdEvaluationCategory = value
        End Set
    End Property
    Public WriteOnly Property Number() As UInt32
        Set(value As UInt32)
            wpNumber = value
        End Set
    End Property
    Public WriteOnly Property Process() As Int16
        Set(value As Int16)
            wpProcess = value
        End Set
    End Property
    Public WriteOnly Property WeightUP() As Double
        Set(value As Double)
            wpWeightUP = value
        End Set
    End Property
    Public WriteOnly Property WeightDOWN() As Double
        Set(value As Double)
            wpWeightDOWN = value
        End Set
    End Property

    ''' <summary>
    ''' This column list is repeated in wpSelectByCMD, and both loaders read the columns by these
    ''' names. A renamed column must change in both statements and in both reader loops.
    ''' </summary>
    Private wpSelectCMD As String = _
            " SELECT [IdClass_EvaluationCategory] " & _
            " ,      [IdClass] " & _
            " ,      [IdEvaluationCategory] " & _
            " ,      [Number] " & _
            " ,      [Process] " & _
            " ,      [Weight] " & _
            " FROM   tblClass_EvaluationCategory "
    ''' <summary>
    ''' {0} is replaced by the condition text that LoadBy builds. It is the only formatting slot, so
    ''' the text must contain no other braces.
    ''' </summary>
    Private wpSelectByCMD = _
            " SELECT [IdClass_EvaluationCategory] " & _
            " ,      [IdClass] " & _
            " ,      [IdEvaluationCategory] " & _
            " ,      [Number] " & _
            " ,      [Process] " & _
            " ,      [Weight] " & _
            " FROM   tblClass_EvaluationCategory " & _
            " WHERE  {0} "
    Sub New()

        'defaults 
        wpIdCLass_EvaluationCategory = 0
        wpIdClass = 0
        wpIdEvaluationCategory = 0
        wpNumber = 0
        wpProcess = 0
        wpWeightDOWN = 0
        wpWeightUP = 0
    End Sub

    ''' <summary>
    ''' Reads the whole table and appends one item per row. It doesn't clear earlier items, so
    ''' calling it twice leaves every row in the list twice.
    ''' </summary>
    Public Sub Load()
        Dim cnn As New OleDbConnection(clsGeneral.ConnectionString)
        Dim cmd As New OleDbCommand(wpSelectCMD, cnn)
        Dim dr As OleDbDataReader
        Try
            cnn.Open()
            cmd.CommandType = CommandType.Text
            dr = cmd.ExecuteReader
            With dr
                Do While .Read
                    Dim Obj As New clsClass_EvaluationCategory
                    ' Each NULL column becomes 0 before it is assigned. IIf evaluates both
                    ' branches, which is harmless here because reading a column has no side
                    ' effect.
                    Obj.Id = IIf(IsDBNull(.Item("IdClass_EvaluationCategory")), 0, .Item("IdClass_EvaluationCategory"))
                    ' Only the ids of the related class and category are set. No Load runs on
                    ' those objects here, so their other members keep whatever a new instance
                    ' holds.
                    Obj._Class.Id = IIf(IsDBNull(.Item("IdClass")), 0, .Item("IdClass"))
                    Obj.EvaluationCategory.Id = IIf(IsDBNull(.Item("IdEvaluationCategory")), 0, .Item("IdEvaluationCategory"))
                    Obj.Number = IIf(IsDBNull(.Item("Number")), 0, .Item("Number"))
                    Obj.Process = IIf(IsDBNull(.Item("Process")), 0, .Item("Process"))
                    Obj.Weight = IIf(IsDBNull(.Item("Weight")), 0, .Item("Weight"))
                    Me.Add(Obj)
                    Obj = Nothing

                Loop
                .Close()
            End With
            cnn.Close()
            cnn.Dispose()
            cnn = Nothing
        Catch ex As Exception
            dr = Nothing
            cmd.Dispose()
            If cnn.State = ConnectionState.Open Then cnn.Close()
            cnn.Dispose()
            cnn = Nothing
            ' Rethrows with the type name and ".Load" in the message and the caught exception as
            ' InnerException, so the original stack is kept.
            Throw New Exception(Me.GetType.ToString & ".Load: " & ex.Message, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Each True flag adds one equality test against the value stored earlier through the matching
    ''' write-only property. Flags left False add no condition.
    ''' </summary>
    Public Sub LoadBy(Optional ByVal _idClass_EvaluationCategory As Boolean = False, _
            Optional ByVal _idClass As Boolean = False, Optional ByVal _idEvaluationCategory As Boolean = False, _
            Optional ByVal _Number As Boolean = False, Optional ByVal _Process As Boolean = False, _
            Optional ByVal _Weight As Boolean = False)
        ' Starting from the always-true " 1 = 1 " lets every condition be appended with AND, and
        ' selects all rows when no flag is True. Example: IdClass = 7 and LoadBy(_idClass:=True)
        ' give WHERE 1 = 1 AND [IdClass] = 7.
        Dim _where As String = " 1 = 1 "
        Dim _Sql As String = wpSelectByCMD

        If _idClass_EvaluationCategory Then _where += " AND [IdClass_EvaluationCategory] = " & wpIdCLass_EvaluationCategory
        If _idClass Then _where += " AND [IdClass] = " & wpIdClass
        If _idEvaluationCategory Then _where += " AND [IdEvaluationCategory] = " & wpIdEvaluationCategory
        If _Number = True Then _where += " AND [Number] = " & wpNumber
        If _Process Then _where += " AND [Process] = " & wpProcess
        ' Both bounds are written with the invariant culture, so 0.5 becomes 0.5 and not 0,5 under
        ' a comma-decimal locale. Example: DOWN 0.5 and UP 2 give [Weight] BETWEEN 0.5 AND 2.
        If _Weight Then _where += " AND [Weight] BETWEEN " & wpWeightDOWN.ToString(System.Globalization.CultureInfo.InvariantCulture) & " AND " & wpWeightUP.ToString(System.Globalization.CultureInfo.InvariantCulture)
        _Sql = String.Format(_Sql, _where)

        Dim cnn As New OleDbConnection(clsGeneral.ConnectionString)
        Dim cmd As New OleDbCommand(_Sql, cnn)
        Dim dr As OleDbDataReader
        Try
            cnn.Open()
            cmd.CommandType = CommandType.Text
            dr = cmd.ExecuteReader
            With dr
                Do While .Read
                    Dim Obj As New clsClass_EvaluationCategory
                    ' This row mapping is the same as the one in Load, so any change to the
                    ' columns must be made in both loops.
                    Obj.Id = IIf(IsDBNull(.Item("IdClass_EvaluationCategory")), 0, .Item("IdClass_EvaluationCategory"))
                    Obj._Class.Id = IIf(IsDBNull(.Item("IdClass")), 0, .Item("IdClass"))
                    Obj.EvaluationCategory.Id = IIf(IsDBNull(.Item("IdEvaluationCategory")), 0, .Item("IdEvaluationCategory"))
                    Obj.Number = IIf(IsDBNull(.Item("Number")), 0, .Item("Number"))
                    Obj.Process = IIf(IsDBNull(.Item("Process")), 0, .Item("Process"))
                    Obj.Weight = IIf(IsDBNull(.Item("Weight")), 0, .Item("Weight"))
                    Me.Add(Obj)
                    Obj = Nothing
                 Loop
                .Close()
            End With
            cnn.Close()
            cnn.Dispose()
            cnn = Nothing
        Catch ex As Exception
            dr = Nothing
            cmd.Dispose()
            If cnn.State = ConnectionState.Open Then cnn.Close()
            cnn.Dispose()
            cnn = Nothing
            Throw New Exception(Me.GetType.ToString & ".Load: " & ex.Message, ex)
        End Try
    End Sub


End Class
