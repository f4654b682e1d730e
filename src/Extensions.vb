Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Ink

''' <summary>
''' Converts a Boolean to a WPF Visibility, reads the rotation angle from a pen's stylus-tip
''' transform, and defines InkCanvasAction. An InkCanvasAction is one undo/redo entry that holds
''' the strokes an action added and removed, together with its editing mode and its time. Merge
''' folds a following point-erase entry into an earlier point-erase entry. The combined entry
''' keeps the later time and the net sets of added and removed strokes.
''' </summary>
Friend Module Extensions
    ' ======================================================================
    ' Name : ToVisibility()
    ' Date : 2022/03/20
    ' Desc : The Extension of Boolean that allows you to cast a boolean
    '        value directly to Visibility.
    ' ======================================================================
    Friend Function ToVisibility(ByVal value As Boolean) As Visibility
        ' False maps to Collapsed rather than Hidden, so the element also gives up its layout
        ' space.
        If value Then
            Return Visibility.Visible
        Else
            Return Visibility.Collapsed
        End If
    End Function

    ' ======================================================================
    ' Name : GetStylusTipRotationAngle()
    ' Date : 2022/03/20
    ' Desc : Gets the angle of rotation of the DrawingAttributes class in
    '        degrees.
    ' ======================================================================
    <System.Runtime.CompilerServices.Extension()> Friend Function GetStylusTipRotationAngle(ByVal da As DrawingAttributes, ByVal isClockwise As Boolean) As Double
        If da Is Nothing Then Return 0

        Dim angle As Double = 0
        Try
            ' Atan2 of M21 over M11 reads the rotation out of the matrix: for a transform
            ' built with Matrix.Rotate(30), M11 is about 0.866 and M21 is -0.5, giving -30,
            ' and 30 when isClockwise is True.
            angle = Math.Atan2(da.StylusTipTransform.M21, da.StylusTipTransform.M11) * 180.0 / Math.PI
            If isClockwise Then angle *= -1
        Catch ex As Exception
            ' Any failure reading the transform yields 0, the same value returned for Nothing.
            angle = 0
        End Try

        Return angle
    End Function

End Module

' ======================================================================
' Name : InkCanvasAction
' Date : 3/28/2022
' Desc : A Custom Class that allows the InkCanvas to maintain a Undo/Redo
'        stack of strokes to work with.
' ======================================================================
Friend Class InkCanvasAction
    ''' <summary>
    ''' Merge decides only by EditingMode, not by this enum.
    ''' </summary>
    Friend Enum EnumInkCanvasActionType
        Draw
        EraseByStroke
        Clear
    End Enum

    '//----------------------------------------------------------------------

    Friend EditingMode As InkCanvasEditingMode = InkCanvasEditingMode.Ink 'add 2018-1-31
    '/ <summary> Strokes added due to "DRAW" action </ summary>
    Private _AddedStrokes As New StrokeCollection
    ''' <summary>
    ''' The setter stores the given collection object itself, so later Merge calls change that
    ''' same collection.
    ''' </summary>
    Friend Property AddedStrokes() As StrokeCollection
        Get
            Return _AddedStrokes
        End Get
        Set(ByVal value As StrokeCollection)
            _AddedStrokes = value
        End Set
    End Property

    '/ <summary> Strokes removed due to "ERASE" or "CLEAR" action </ summary>
    Private _RemovedStrokes As New StrokeCollection
    Friend Property RemovedStrokes() As StrokeCollection
        Get
            Return _RemovedStrokes
        End Get
        Set(ByVal value As StrokeCollection)
            _RemovedStrokes = value
        End Set
    End Property

    '/ <summary> The time of this action had happened. </ summary>
    Private _ActionTime As Date = Now
    ''' <summary>
    ''' Holds the moment the object was created until set; Merge overwrites it with the newer
    ''' action's time.
    ''' </summary>
    Friend Property ActionTime() As Date
        Get
            Return _ActionTime
        End Get
        Set(ByVal value As Date)
            _ActionTime = value
        End Set
    End Property

    '//----------------------------------------------------------------------

    '/<summary>combine the new action to the previous action on Undo/Redo stack, return TRUE if successful</summary>
    Friend Function Merge(ByVal newAction As InkCanvasAction) As Boolean
        'modify 2018-1-31:
        'Because every time Undo/Redo operation will reload whole strokes collection, so even for EraseByStroke,
        'the increment-removing approach will cause strokes multiple loading with progressive number of times
        'so that hidden strokes always exist and will be loaded on current canvas.
        'For EraseByStroke, only EraseByPoint can be merged, because the increment-removing approach based strokes
        'has overlap and needs to remove the repeated strokes
        Try
            ' Both this action and the new one must be point-erase actions; otherwise False is
            ' returned before any collection is touched.
            If Me.EditingMode <> InkCanvasEditingMode.EraseByPoint Then Return False

            '----------------------------------------------------------

            If newAction.EditingMode <> InkCanvasEditingMode.EraseByPoint Then Return False

            '----------------------------------------------------------

            'combine added strokes by removing them together
            For Each removedStroke In newAction.RemovedStrokes
                'The stroke removed in new action was added in previous action, simply undo its adding
                If Me._AddedStrokes.Contains(removedStroke) Then
                    ' A stroke that this action added and the new action erased cancels out:
                    ' it is dropped from the added set and is never listed as removed.
                    ' Example: this action removed S and added fragments A and B; the new
                    ' action removes A and adds C; afterwards added is {B, C} and removed is
                    ' {S}.
                    Me._AddedStrokes.Remove(removedStroke)
                Else
                    'The stroke removed in new action was new one, remove it in removing stack
                    Me._RemovedStrokes.Add(removedStroke)
                End If
            Next

            '----------------------------------------------------------

            'combine removed strokes by adding them together
            Me._AddedStrokes.Add(newAction.AddedStrokes)

            '----------------------------------------------------------

            'Using the new time as the new action time
            Me.ActionTime = newAction.ActionTime
            Return True
        Catch ex As Exception
            ' Any exception, including one caused by a Nothing newAction, reports the merge as
            ' failed.
            Return False
        End Try
    End Function
End Class
