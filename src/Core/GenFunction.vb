Imports System.Globalization
Imports System.IO
Imports System.Web

Namespace Cylaza.Sysatro.CAS.Core
    Public Class GenFunction
        ''' <summary>Adds a line to App_Data/ErrorLog.txt under the application's folder.</summary>
        Public Sub AddToLogFile(ByVal message As String, ByVal ex As Exception)
            Dim folder As String = Path.Combine(If(HttpRuntime.AppDomainAppPath, AppDomain.CurrentDomain.BaseDirectory), "App_Data")
            Directory.CreateDirectory(folder)
            File.AppendAllText(Path.Combine(folder, "ErrorLog.txt"), Date.Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & message &
                               If(ex Is Nothing, "", " " & ex.GetType().Name & ": " & ex.StackTrace) & Environment.NewLine)
        End Sub

        ''' <summary>Reads text in the given format into dateValue; False when it is not such a date.</summary>
        Public Function ConvertToDate(ByVal text As String, ByRef dateValue As Date, ByVal format As String) As Boolean
            Return Date.TryParseExact(text, format, CultureInfo.InvariantCulture, DateTimeStyles.None, dateValue)
        End Function
    End Class
End Namespace
