' Keeps a typed list of clsReferenceType objects on top of CollectionBase and fills it from
' tblReferenceType through OLE DB. The loaders do not clear the list: each one appends a new
' object per row read, so calling two of them in turn gathers both results. The On* overrides
' reject any value whose runtime type is not exactly the type resolved from the name
' "GarneTo.clsReferenceType", which keeps the cast in Item valid. Each loader opens its own
' connection from clsGeneral.ConnectionString and rethrows failures wrapped with the method name.
Imports System.Data.OleDb

Public Class clsReferenceTypesCol
    Inherits CollectionBase

#Region "SQL statement strings"

    Private wpSelectQry As String = " SELECT        [idReferenceType] ," & _
                                      "              [ReferenceTypeName] ," & _
                                      "              [OutOfUse] " & _
                                      " FROM          tblReferenceType " & _
                                      " WHERE         [OutOfUse] = FALSE "


    ''' <summary>
    ''' Joins type to reference to question, so a type would appear once per matching question;
    ''' DISTINCT collapses those duplicates. None of the three tables is filtered on OutOfUse, so
    ''' flagged types and references are included.
    ''' </summary>
    Private wpSelectByQuestionList As String = " SELECT DISTINCT           " & _
                                                " RT.[idReferenceType]  ,        " & _
                                                " RT.[ReferenceTypeName]  ,        " & _
                                                " RT.[OutOfUse] " & _
                                                " FROM       (( tblReferenceType As RT " & _
                                                " INNER JOIN   " & _
                                                " tblReference As R ON RT.[idReferenceType] = R.[idReferenceType] ) " & _
                                                " INNER JOIN   " & _
                                                " tblQuestion As Q ON R.[idReference] = Q.[idReference] ) " & _
                                                " WHERE     {0} "


    ''' <summary>
    ''' {0} receives the condition that LoadBy builds, starting with the always-true " 1 = 1 ".
    ''' </summary>
    Private wpSelectBy As String = " SELECT     [idReferenceType]  ,         " & _
                                    " [ReferenceTypeName]  ,         " & _
                                    " [OutOfUse] " & _
                                    " FROM       tblReferenceType " & _
                                    " WHERE      {0} "


#End Region

#Region "Methods"

    ''' <summary>
    ''' Default property, so col(i) works. CType turns the stored Object back into clsReferenceType,
    ''' and an index outside the list throws from List.
    ''' </summary>
    Default Public Property Item(ByVal index As Integer) As clsReferenceType

        Get
            Return CType(List(index), clsReferenceType)
        End Get

        Set(ByVal Value As clsReferenceType)
            List(index) = Value
        End Set

    End Property

    ''' <summary>
    ''' Returns the index at which the item was stored; OnValidate and OnInsert run before it is
    ''' added.
    ''' </summary>
    Public Function Add(ByVal value As clsReferenceType) As Integer

        Return (List.Add(value))

    End Function

    Public Function indexof(ByVal value As clsReferenceType) As Integer

        Return (List.IndexOf(value))

    End Function

    Public Sub Remove(ByVal value As clsReferenceType)

        List.Remove(value)

    End Sub

    Public Function Contains(ByVal Value As clsReferenceType) As Boolean

        Return (List.Contains(Value))

    End Function

    ''' <summary>
    ''' The check compares exact runtime types with Is, so an instance of a class derived from
    ''' clsReferenceType is refused as well.
    ''' </summary>
    Protected Overrides Sub OnInsert(ByVal index As Integer, _
                                        ByVal value As Object)

        If Not value.GetType() Is Type.GetType("GarneTo.clsReferenceType") Then

            Throw New ArgumentException("Value must be of type clsReferenceType.", "value")

        End If

    End Sub

    ''' <summary>
    ''' Applies the same exact-type check when an item is removed through List.
    ''' </summary>
    Protected Overrides Sub OnRemove(ByVal index As Integer, _
                                         ByVal value As Object)

        If Not value.GetType() Is Type.GetType("GarneTo.clsReferenceType") Then

            Throw New ArgumentException("Value must be of type clsReferenceType.", "value")

        End If

    End Sub

    ''' <summary>
    ''' Checks only the incoming value; the value being replaced is not inspected.
    ''' </summary>
    Protected Overrides Sub OnSet(ByVal index As Integer, _
                                      ByVal oldValue As Object, _
                                       ByVal newValue As Object)


        If Not newValue.GetType() Is Type.GetType("GarneTo.clsReferenceType") Then

            Throw New ArgumentException("newValue must be of type clsReferenceType.", "newValue")

        End If
    End Sub

    ''' <summary>
    ''' CollectionBase calls this before the insert, remove and set hooks, so each value is checked
    ''' here and again in the specific hook. A Nothing value makes GetType throw
    ''' NullReferenceException before the comparison.
    ''' </summary>
    Protected Overrides Sub OnValidate(ByVal value As Object)

        If Not value.GetType() Is Type.GetType("GarneTo.clsReferenceType") Then

            Throw New ArgumentException("value must be of type clsReferenceType.")

        End If

    End Sub

    ''' <summary>
    ''' Appends every type not flagged out of use, one new object per row.
    ''' </summary>
    Public Sub Load()


        Dim dbconnection As New OleDbConnection(clsGeneral.ConnectionString)
        Dim dbCommand As New OleDbCommand(wpSelectQry, dbconnection)
        dbCommand.CommandType = CommandType.Text

        Try
            dbconnection.Open()

            Dim dbdatareader As OleDbDataReader = dbCommand.ExecuteReader()

            While dbdatareader.Read()
                Dim objReferenceType As New clsReferenceType

                ' The key column is assigned without a DBNull check, unlike the two columns below,
                ' and is converted to UInteger.
                objReferenceType.Id = dbdatareader("idReferenceType")
                objReferenceType.ReferenceTypeName = IIf(IsDBNull(dbdatareader("ReferenceTypeName")), "", dbdatareader("ReferenceTypeName"))
                objReferenceType.OutOfUse = IIf(IsDBNull(dbdatareader("OutOfUse")), False, dbdatareader("OutOfUse"))

                Me.Add(objReferenceType)

                objReferenceType = Nothing

            End While

            dbdatareader = Nothing

            dbCommand.Dispose()

            dbconnection.Close()

            dbconnection.Dispose()
            dbconnection = Nothing

        Catch oExcept As Exception

            dbCommand.Dispose()
            If dbconnection.State = ConnectionState.Open Then dbconnection.Close()
            dbconnection.Dispose()
            dbconnection = Nothing

            Throw New Exception("clsReferenceTypesCol.Load: " & oExcept.Message.ToString(), oExcept)
        End Try


    End Sub

    ''' <summary>
    ''' Appends each type that has a reference with at least one question whose id is in the list.
    ''' The list holds the ids as strings.
    ''' </summary>
    Public Sub LoadByidQuestionList(ByVal prmidsQuestion As ArrayList)
        ' An empty list loads nothing, since an empty In list is not valid SQL.
        If prmidsQuestion.Count = 0 Then Exit Sub

        Dim strQuery As String = ""

        Dim dbcommand As OleDbCommand = Nothing

        Dim dbconnection As OleDbConnection = Nothing

        Dim dbdatareader As OleDbDataReader = Nothing

        Dim strCondition As String = " Q.[idQuestion] In ("
        Dim objReferenceType As clsReferenceType = Nothing

        Try

            ' Each entry is parsed as Long, so a non-numeric entry throws FormatException, which
            ' is rethrown wrapped. Writing the parsed number back keeps only digits and a possible
            ' minus sign in the SQL text.
            For Each prmid As String In prmidsQuestion
                strCondition += Long.Parse(prmid).ToString() & ", "
            Next

            ' Example: ids "3" and "8" build " Q.[idQuestion] In (3, 8, ". Trim drops the outer
            ' spaces, and Remove cuts the last character, the comma, giving "Q.[idQuestion] In (3,
            ' 8"; the next line adds ")".
            strCondition = Trim(strCondition).Remove((Len(Trim(strCondition)) - 1))

            strCondition += ")"

            strQuery = wpSelectByQuestionList
            strQuery = String.Format(strQuery, _
                                          strCondition)

            dbconnection = New OleDbConnection(clsGeneral.ConnectionString)
            dbcommand = New OleDbCommand(strQuery, dbconnection)

            dbconnection.Open()


            dbdatareader = dbcommand.ExecuteReader()

            With dbdatareader

                While .Read()

                    objReferenceType = New clsReferenceType

                    objReferenceType.Id = IIf(IsDBNull(!idReferenceType), 0, !idReferenceType)
                    objReferenceType.ReferenceTypeName = IIf(IsDBNull(!ReferenceTypeName), "", !ReferenceTypeName)
                    objReferenceType.OutOfUse = IIf(IsDBNull(!OutOfUse), False, !OutOfUse)

                    Me.Add(objReferenceType)

                    objReferenceType = Nothing

                End While

            End With

            dbdatareader.Close()

            dbdatareader = Nothing

            dbcommand.Dispose()

            dbcommand = Nothing

            If dbconnection.State = ConnectionState.Open Then
                dbconnection.Close()
            End If

            dbconnection = Nothing

        Catch oExcept As Exception

            If dbdatareader IsNot Nothing Then dbdatareader.Close()

            dbdatareader = Nothing

            If dbcommand IsNot Nothing Then dbcommand.Dispose()

            dbcommand = Nothing

            If dbconnection IsNot Nothing AndAlso dbconnection.State = ConnectionState.Open Then
                dbconnection.Close()
            End If

            dbconnection = Nothing

            Throw New Exception(Me.GetType.ToString & _
                                ".LoadByidQuestionList: " & oExcept.Message, _
                                oExcept)
        End Try

    End Sub

    ''' <summary>
    ''' Appends each type whose name equals the given text. Like the single-object LoadBy, this does
    ''' not skip rows flagged out of use.
    ''' </summary>
    Public Sub LoadBy(ByVal prmReferenceTypeName As String)

        Dim objConn As OleDbConnection = Nothing
        Dim objcmd As OleDbCommand = Nothing
        Dim objDr As OleDbDataReader = Nothing

        Dim strSQLCondition As String = " 1 = 1 "
        Dim strSQLQuery As String = ""

        Try
            strSQLCondition += " AND " & _
                                "ReferenceTypeName" & _
                                " = ?"

            strSQLQuery = wpSelectBy
            strSQLQuery = String.Format(strSQLQuery, strSQLCondition)

            objConn = New OleDbConnection(clsGeneral.ConnectionString)
            objcmd = New OleDbCommand(strSQLQuery, objConn)
            objcmd.CommandType = CommandType.Text
            ' The parameter is bound by position to the single ? in the condition; its name is
            ' only a label.
            objcmd.Parameters.AddWithValue("@ReferenceTypeName", prmReferenceTypeName)

            objConn.Open()

            objDr = objcmd.ExecuteReader()

            With objDr
                While .Read()
                    Dim objReferenceType As New clsReferenceType


                    objReferenceType.Id = IIf(IsDBNull(!idReferenceType), 0, !idReferenceType)
                    objReferenceType.ReferenceTypeName = IIf(IsDBNull(!ReferenceTypeName), "", !ReferenceTypeName)
                    objReferenceType.OutOfUse = IIf(IsDBNull(!OutOfUse), False, !OutOfUse)

                    Me.Add(objReferenceType)

                    objReferenceType = Nothing

                End While
            End With

            objDr.Close()
            objDr = Nothing
            objcmd.Dispose()
            objcmd = Nothing

            If objConn.State = ConnectionState.Open Then
                objConn.Close()
            End If

            objConn = Nothing

        Catch oExcept As Exception

            If objDr IsNot Nothing Then objDr.Close()
            objDr = Nothing
            If objcmd IsNot Nothing Then objcmd.Dispose()
            objcmd = Nothing

            If objConn IsNot Nothing AndAlso objConn.State = ConnectionState.Open Then
                objConn.Close()
            End If

            objConn = Nothing

            Throw New Exception(Me.GetType.ToString & _
                                ".LoadBy: " & oExcept.Message, _
                                oExcept)
        End Try

    End Sub

#End Region

End Class
