' Looks up one item by a code, either as a UPC or by a second lookup, and fills an ItemResponse
' with its id, description, UPC and conversion factor. The caller owns the connection; the
' function only creates and disposes its own command and reader.
Imports System.ServiceModel
Imports System.Data.SqlClient
Imports RenleTro.Data
Imports RenleTro.Logger
Imports RenleTro.GalaxyTrack.FenvoVia.Core
Imports Westwind.Utilities

Partial Public Class GalaxyTrackCoreService
    Implements ICoreService

#Region "Private Functions"
    ''' <summary>
    ''' Returns True whenever the query ran, whether or not a row matched, so callers must check the
    ''' response's error to tell found from missing; False means an exception occurred.
    ''' </summary>
    Private Function TryReadItem(ByVal connection As SqlConnection, ByVal code As String, ByRef response As ItemResponse, ByVal byUpc As Boolean) As Boolean
        Dim result As Boolean = False
        ' Starts with a NotImplemented error so response is never Nothing, even if creating the
        ' command throws.
        response = New ItemResponse(ErrorCode.NotImplemented, Resources.StringTable.GetString(67304))
        Try
            Using command As SqlCommand = connection.CreateCommand
                ' byUpc chooses both this SQL text and which set of column names is read below.
                If byUpc Then command.CommandText = Resources.StringTable.GetString(122156) Else command.CommandText = Resources.StringTable.GetString(122538)
                command.Parameters.AddWithValue(Resources.StringTable.GetString(122702), code)

                Using reader As SqlDataReader = command.ExecuteReader()
                    ' Only the first row is used; any further matches are ignored.
                    If reader.Read Then
                        response.ClearError()
                        If byUpc Then
                            With response
                                .ItemId = SqlConnectionManager.GetStringValue(reader(Resources.StringTable.GetString(93442)), Nothing, True)
                                .ShortDesc = SqlConnectionManager.GetStringValue(reader(Resources.StringTable.GetString(6674)), Nothing, True)
                                ' The searched code is passed as the UPC default here, and 1.0 as
                                ' the conversion factor default.
                                .UPC = SqlConnectionManager.GetStringValue(reader(Resources.StringTable.GetString(6300)), code, True)
                                .ConversionFactor = SqlConnectionManager.GetDoubleValue(reader(Resources.StringTable.GetString(7466)), 1.0)
                            End With
                        Else
                            With response
                                .ItemId = SqlConnectionManager.GetStringValue(reader(Resources.StringTable.GetString(93442)), Nothing, True)
                                .ShortDesc = SqlConnectionManager.GetStringValue(reader(Resources.StringTable.GetString(122714)), Nothing, True)
                                .UPC = SqlConnectionManager.GetStringValue(reader(Resources.StringTable.GetString(118374)), code, True)
                                .ConversionFactor = SqlConnectionManager.GetDoubleValue(reader(Resources.StringTable.GetString(122736)), 1.0)
                            End With
                        End If
                    Else
                        ' A missing row is not a failure: the response carries ErrorCode.Missing
                        ' while the function still returns True.
                        If byUpc Then response.SetError(ErrorCode.Missing, Resources.StringTable.GetString(122772)) Else response.SetError(ErrorCode.Missing, Resources.StringTable.GetString(122816))
                    End If

                    result = True
                End Using
            End Using
        Catch ex As Exception
            ' Any exception replaces the earlier error with InternalError and is logged along with
            ' byUpc.
            result = False
            response.SetError(ErrorCode.InternalError, ex.Message)
            AppLogger.LogMsg(LogLevel.Error, String.Format(Resources.StringTable.GetString(122862), byUpc, ex))
        End Try

        Return result
    End Function
#End Region

End Class
