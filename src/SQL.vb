Imports System.Data
Imports System.Data.SqlServerCe

Public Class SQL
    Public strSQL As String
    Public Shared conn As SqlCeConnection
    Private Shared miTrans As SqlCeTransaction
    Private Shared comando As SqlCeCommand
    Public vecDatos As ArrayList
    Public strError As String
    Private Shared blnexito As Boolean

    ''' <summary>
    ''' An open connection is reused; a missing or closed one is replaced by a new one and opened.
    ''' </summary>
    Private Shared Function AbrirConn(ByRef conn As SqlCeConnection) As Boolean
        blnexito = True
        '-------Comprueba si la conexion esta abierta-------------------'
        If conn Is Nothing OrElse conn.State = ConnectionState.Closed Then
            '----------------Abre una nueva conexion-------------------'
            Try
                conn = New SqlCeConnection
                ' Reads funciones.DB, so InicializarVarConst must run first.
                conn.ConnectionString = "Data Source=" + funciones.DB
                conn.Open()
            Catch ex As Exception
                'Informar posibles errores de coneccion'
                MsgBox("Ocurrio un error al intentar abrir una coneccion SQL. Error:" & ex.Message)
                blnexito = False
            End Try
        End If
        Return blnexito
    End Function

    ''' <summary>
    ''' For I, U or D, Datos gets the affected row count; any other type returns an open reader that
    ''' the caller must close. A failed reader closes conn and sets msgError.
    ''' </summary>
    Public Shared Function EjecutarSQL(ByVal strSQL As String, ByRef Datos As Object, ByVal tipoConsulta As Char, ByRef msgError As String) As Boolean
        blnexito = AbrirConn(conn)
        If blnexito Then
            ' SET de la coneccion + TIPO + STRING
            Dim command As SqlCeCommand = New SqlCeCommand(strSQL, SQL.conn, SQL.miTrans)
            'Si es INSERT, UPDATE o DELETE
            If tipoConsulta = "I" Or tipoConsulta = "U" Or tipoConsulta = "D" Then
                Try
                    Datos = command.ExecuteNonQuery()
                Catch ex As Exception
                    blnexito = False
                    msgError = ex.Message
                End Try
            Else
                Try
                    Datos = command.ExecuteReader()
                Catch ex As Exception
                    conn.Close()
                    blnexito = False
                    msgError = ex.Message
                End Try
            End If

        End If
        Return blnexito
    End Function

    ''' <summary>
    ''' The transaction is kept in one shared field, so only one can be open; later EjecutarSQL
    ''' commands join it.
    ''' </summary>
    Public Shared Function BeginTran(ByRef conn As SqlCeConnection) As Boolean
        blnexito = AbrirConn(conn)
        If blnexito Then
            Try
                SQL.miTrans = conn.BeginTransaction()
            Catch ex As SqlCeException
                blnexito = False
            End Try
        End If
        Return blnexito
    End Function

    ''' <summary>
    ''' miTrans is cleared after a commit, so later commands run outside it.
    ''' </summary>
    Public Shared Function CommitTran(ByRef conn As SqlCeConnection) As Boolean
        blnexito = True
        Try
            SQL.miTrans.Commit()
            SQL.miTrans.Dispose()
            SQL.miTrans = Nothing
        Catch ex As DBConcurrencyException
            blnexito = False
        End Try
        Return blnexito
    End Function

    ''' <summary>
    ''' Closes conn, clears miTrans and always returns True.
    ''' </summary>
    Public Shared Function RollBackTran(ByRef conn As SqlCeConnection, ByVal TransError As String) As Boolean
        blnexito = True
        SQL.miTrans.Rollback()
        conn.Close()
        SQL.miTrans.Dispose()
        SQL.miTrans = Nothing
        MessageBox.Show(TransError)
        Return blnexito
    End Function

End Class
