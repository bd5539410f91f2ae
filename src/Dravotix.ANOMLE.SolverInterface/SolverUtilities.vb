' Helpers for solver code: a fixed UTF-8 encoding, a relative gap, and a new randomly named temp
' folder.
Imports System.IO
Imports System.Text

Public Module SolverUtilities

    Private _StringEncoding As Encoding = Encoding.UTF8

    Public ReadOnly Property StringEncoding As Encoding
        Get
            Return _StringEncoding
        End Get
    End Property

    Function CalculateGap(best_bound As Double, current_obj_val As Double) As Double
        ' The divisor is floored at 1e-10 to avoid zero; bound 95, objective 100 gives 5/100 =
        ' 0.05.
        Return Math.Min(Math.Abs(best_bound - current_obj_val) / Math.Max(1.0E-10, Math.Abs(current_obj_val)), Double.MaxValue)
    End Function

    ''' <summary>
    ''' Create a uniquely named directory in the operating system temp directory
    ''' </summary>
    Public Function CreateTempDirectory() As DirectoryInfo

        Dim file_path As String
        ' Retries until no file or directory has the random name.
        Do
            file_path = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Loop While File.Exists(file_path) OrElse Directory.Exists(file_path)

        Return Directory.CreateDirectory(file_path)

    End Function
End Module
