' Fills a typed list of clsOwners from the tblOwners table over OLE DB. Load appends every row,
' while LoadBy appends only rows matching the filter values first stored through the write-only
' OwnerKey, Name and Visible properties, with its Boolean arguments choosing which filters apply.
' Neither method clears the list, so repeated calls add to what is already there. The
' CollectionBase hooks refuse any item whose exact runtime type is not the one resolved from
' "GarneTo.clsOwners", so subclasses are refused too.
Imports System.Data.OleDb

Public Class clsOwnersCol
    Inherits CollectionBase

    ''' <summary>
    ''' These values are read only by LoadBy, so they must be set before calling it.
    ''' </summary>
    Private wpOwnerKey As UInt32
    Private wpName As String
    Private wpVisible As Boolean

    Private wpSelectCMD As String
    ''' <summary>
    ''' Holds a {0} placeholder that LoadBy fills with its WHERE clause through String.Format.
    ''' </summary>
    Private wpSelectByCMD As String

    Public WriteOnly Property OwnerKey() As UInt32
        Set(ByVal value As UInt32)
            wpOwnerKey = value
        End Set
    End Property
    Public WriteOnly Property Name() As String
        Set(ByVal value As String)
            wpName = value
        End Set
    End Property
    Public WriteOnly Property Visible() As Boolean
        Set(ByVal value As Boolean)
            wpVisible = value
        End Set
    End Property

    Public Default Property Item(ByVal index As Integer) _
        As clsOwners
        Get
            Return CType(List(index), clsOwners)
        End Get
        Set(ByVal value As clsOwners)
            List(index) = value
        End Set
    End Property

    Public Function Add(ByVal value As clsOwners) As Integer
        Return (List.Add(value))
    End Function
    Public Function indexof(ByVal value As clsOwners) As Integer
        Return (List.IndexOf(value))
    End Function
    Public Sub Remove(ByVal value As clsOwners)
        List.Remove(value)
    End Sub
    Public Function Contains(ByVal Value As clsOwners) As Boolean
        ' If value is not of type clsOwners, this will return false.
        Return (List.Contains(Value))
    End Function
    ''' <summary>
    ''' CollectionBase runs OnValidate and then this check before inserting, so a throw here leaves
    ''' the list unchanged.
    ''' </summary>
    Protected Overrides Sub OnInsert(ByVal index As Integer, _
        ByVal value As Object)
        If value.GetType() IsNot _
            System.Type.GetType("GarneTo.clsOwners") Then
            Throw New ArgumentException("Value must be of type clsOwners.", _
                "value")
        End If
    End Sub
    Protected Overrides Sub OnRemove(ByVal index As Integer, _
        ByVal value As Object)
        If value.GetType() IsNot _
            System.Type.GetType("GarneTo.clsOwners") Then
            Throw New ArgumentException("Value must be of type clsOwners.", _
                "value")
        End If
    End Sub
    Protected Overrides Sub OnSet(ByVal index As Integer, _
        ByVal oldValue As Object, ByVal newValue As Object)
        If newValue.GetType() IsNot _
            System.Type.GetType("GarneTo.clsOwners") Then
            Throw New ArgumentException("newValue must be of type clsOwners.", _
                "newValue")
        End If
    End Sub
    ''' <summary>
    ''' Called by CollectionBase for inserts, removals and sets, so the same exact-type test runs
    ''' again alongside the specific hooks.
    ''' </summary>
    Protected Overrides Sub OnValidate(ByVal value As Object)
        If value.GetType() IsNot _
            System.Type.GetType("GarneTo.clsOwners") Then
            Throw New ArgumentException("value must be of type clsOwners.")
        End If
    End Sub

    Public Sub New()
        wpSelectCMD = " SELECT    [OwnerKey] , " & _
         "         [Name] , " & _
         "         [Visible] " & _
         " FROM      tblOwners "

        wpSelectByCMD = " SELECT    [OwnerKey] , " & _
         "         [Name] , " & _
         "         [Visible] " & _
         " FROM      tblOwners " & _
         " WHERE     {0} "

        'Initialize properties to default values.
        wpOwnerKey = 0
        wpName = ""
        wpVisible = False

    End Sub
    Public Sub Load()
        Dim cn As New OleDbConnection(clsGeneral.ConnectionString)
        Dim cmd As New OleDbCommand(wpSelectCMD, cn)
        Dim dr As OleDbDataReader
        Try
            cn.Open()
            cmd.CommandType = CommandType.Text
            dr = cmd.ExecuteReader()
            Do While dr.Read()
                Dim Item As New clsOwners
                ' IIf evaluates both branches and returns Object, so database nulls become 0, an
                ' empty string or False, and the result is converted when it is assigned.
                Item.OwnerKey.Id = IIf(IsDBNull(dr("OwnerKey")), 0, dr("OwnerKey"))
                Item.Name = IIf(IsDBNull(dr("Name")), "", dr("Name"))
                Item.Visible = IIf(IsDBNull(dr("Visible")), False, dr("Visible"))
                ' Adding goes through OnValidate and OnInsert, so each row is type-checked as it
                ' is loaded.
                Me.Add(Item)
                Item = Nothing
            Loop
            dr.Close()
            dr = Nothing
            cn.Close()
            cn.Dispose()
            cn = Nothing
        Catch ex As Exception
            ' Cleans up whatever was opened before the failure and then rethrows.
            dr = Nothing
            cmd.Dispose()
            If cn.State = ConnectionState.Open Then cn.Close()
            cn.Dispose()
            cn = Nothing
            ' The new message starts with the type name and method, and the original exception is
            ' kept as InnerException.
            Throw New Exception(Me.GetType().ToString() + ".Load: " + ex.Message, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Omitted arguments default to Nothing, which is False for Boolean, so a call with no
    ''' arguments applies no filter.
    ''' </summary>
    Public Sub LoadBy(Optional ByVal _OwnerKey As Boolean = Nothing, _
         Optional ByVal _Name As Boolean = Nothing, _
         Optional ByVal _Visible As Boolean = Nothing)
        ' Starting from an always-true condition lets each filter be appended with AND. For
        ' example, with wpOwnerKey 5 and only _OwnerKey True, the clause becomes " 1 = 1  AND
        ' OwnerKey = 5".
        Dim WhereClause As String = " 1 = 1 "
        Dim NameFilter As String = Nothing
        If _OwnerKey Then
            WhereClause &= " AND OwnerKey = " & wpOwnerKey
        End If
        If _Name Then
            ' The name goes in through a positional ? parameter instead of being joined into the
            ' SQL text. Wrapping it in % matches any name that contains it, so "an" matches
            ' "Dana".
            WhereClause &= " AND Name LIKE ?"
            NameFilter = "%" & wpName & "%"
        End If
        If _Visible Then
            ' Concatenating a Boolean puts the text True or False into the SQL.
            WhereClause &= " AND Visible = " & wpVisible
        End If
        Dim SqlCMD As String = wpSelectByCMD
        SqlCMD = String.Format(SqlCMD, WhereClause)
        Dim cn As New OleDbConnection(clsGeneral.ConnectionString)
        Dim cmd As New OleDbCommand(SqlCMD, cn)
        ' OLE DB binds parameters by position rather than by name, so the parameter is added only
        ' when the ? placeholder exists.
        If _Name Then cmd.Parameters.AddWithValue("@Name", NameFilter)
        Dim dr As OleDbDataReader
        Try
            cn.Open()
            cmd.CommandType = CommandType.Text
            dr = cmd.ExecuteReader()
            Do While dr.Read()
                Dim Item As New clsOwners
                Item.OwnerKey.Id = IIf(IsDBNull(dr("OwnerKey")), 0, dr("OwnerKey"))
                Item.Name = IIf(IsDBNull(dr("Name")), "", dr("Name"))
                Item.Visible = IIf(IsDBNull(dr("Visible")), False, dr("Visible"))
                Me.Add(Item)
                Item = Nothing
            Loop
            dr.Close()
            dr = Nothing
            cn.Close()
            cn.Dispose()
            cn = Nothing
        Catch ex As Exception
            dr = Nothing
            cmd.Dispose()
            If cn.State = ConnectionState.Open Then cn.Close()
            cn.Dispose()
            cn = Nothing
            Throw New Exception(Me.GetType().ToString() + ".LoadBy: " + ex.Message, ex)
        End Try
    End Sub
End Class
