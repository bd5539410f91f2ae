Imports CustomControls

Partial Public Class ParallelCoordinateControl
    Inherits UserControl


    'Dimension fields for functionality accross the control
    Private WithEvents myPrntForm As Form

End Class
