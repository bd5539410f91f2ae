Namespace My.Resources

    ''' <summary>
    ''' The program's own images, icon and texts, from My Project\Resources.resx.
    ''' </summary>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("Dravotix.ReNCAT.GUI.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Private Function Image(name As String) As Global.System.Drawing.Bitmap
            Return CType(ResourceManager.GetObject(name), Global.System.Drawing.Bitmap)
        End Function

        Friend ReadOnly Property ChartAndGrid() As Global.System.Drawing.Bitmap
            Get
                Return Image("ChartAndGrid")
            End Get
        End Property
        Friend ReadOnly Property ChartOnly() As Global.System.Drawing.Bitmap
            Get
                Return Image("ChartOnly")
            End Get
        End Property
        Friend ReadOnly Property GridOnly() As Global.System.Drawing.Bitmap
            Get
                Return Image("GridOnly")
            End Get
        End Property
        Friend ReadOnly Property FillLeftHS() As Global.System.Drawing.Bitmap
            Get
                Return Image("FillLeftHS")
            End Get
        End Property
        Friend ReadOnly Property FillRightHS() As Global.System.Drawing.Bitmap
            Get
                Return Image("FillRightHS")
            End Get
        End Property
        Friend ReadOnly Property WarmStart() As Global.System.Drawing.Bitmap
            Get
                Return Image("WarmStart")
            End Get
        End Property
        Friend ReadOnly Property delete_chart() As Global.System.Drawing.Bitmap
            Get
                Return Image("delete_chart")
            End Get
        End Property
        Friend ReadOnly Property ErrorSmall() As Global.System.Drawing.Bitmap
            Get
                Return Image("ErrorSmall")
            End Get
        End Property
        Friend ReadOnly Property WarningSmall() As Global.System.Drawing.Bitmap
            Get
                Return Image("WarningSmall")
            End Get
        End Property
        Friend ReadOnly Property InformationSmall() As Global.System.Drawing.Bitmap
            Get
                Return Image("InformationSmall")
            End Get
        End Property
        Friend ReadOnly Property splash() As Global.System.Drawing.Bitmap
            Get
                Return Image("splash")
            End Get
        End Property
        Friend ReadOnly Property rencat() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("rencat"), Global.System.Drawing.Icon)
            End Get
        End Property
        Friend ReadOnly Property COPYRIGHT() As String
            Get
                Return ResourceManager.GetString("COPYRIGHT")
            End Get
        End Property
        Friend ReadOnly Property README() As String
            Get
                Return ResourceManager.GetString("README")
            End Get
        End Property
    End Module
End Namespace
