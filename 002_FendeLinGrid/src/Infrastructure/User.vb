' Exposes the grid's interaction options as one flat set of Boolean, Integer and enum properties
' over a RaltaLia passed to the constructor. The options cover context-menu entries, keyboard
' shortcuts, scrolling, focus movement, sorting, panning and mouse behavior. Each property
' forwards to a member of that object's MouseA, FocusingA, DrawingA, Sorting or DicGrid parts, or
' to the RaltaLia itself. Two write-only properties set whole groups of flags in one assignment,
' and Scrolling folds two scroll-bar flags into one enum value. The constructor must run with a
' live RaltaLia before any property is touched, because no member checks the reference.
Imports FendeLin.Grid.BasicGrid

Namespace Infrastructure
    ''' <summary>
    ''' User keeps no option values of its own. Every property reads or writes straight through to
    ''' the RaltaLia given to the constructor. Changes made on that object elsewhere show up here at
    ''' once, and several User objects over the same RaltaLia share one set of options.
    ''' </summary>
    Public Class User
        ''' <summary>
        ''' The only field; nothing is cached, so each getter re-reads the current flag on the
        ''' RaltaLia and each setter takes effect there immediately.
        ''' </summary>
        Private CKG As RaltaLia

        ''' <summary>
        ''' Write-only, so there is no combined value to read back; query the individual UseContext
        ''' properties instead. It does not assign UseContextMenuA, so the menu switch read by
        ''' UseContextMenu keeps its previous value.
        ''' </summary>
        Public WriteOnly Property UseContextMenuAll As Boolean
            Set(value As Boolean)
                CKG.MouseA.UseContextAddRowA = value
                CKG.MouseA.UseContextAddColA = value
                CKG.MouseA.UseContextAddRowA = value
                CKG.MouseA.UseContextAddColA = value
                CKG.MouseA.UseContextDelRowA = value
                CKG.MouseA.UseContextDelColA = value
                CKG.MouseA.UseContextAddCommentA = value
                CKG.MouseA.UseContextDelCommentA = value
                ' Use_AutoAdjustA is also written by UseKeyAll, so when both group setters are
                ' used, the later assignment decides this flag.
                CKG.FocusingA.Use_AutoAdjustA = value
            End Set
        End Property

        ''' <summary>
        ''' Separate from the per-item flags below; UseContextMenuAll leaves it unchanged, so it
        ''' must be set on its own.
        ''' </summary>
        Public Property UseContextMenu As Boolean
            Get
                Return CKG.MouseA.UseContextMenuA
            End Get
            Set(value As Boolean)
                CKG.MouseA.UseContextMenuA = value
            End Set
        End Property

        Public Property UseContextAddRow As Boolean
            Get
                Return CKG.MouseA.UseContextAddRowA
            End Get
            Set(value As Boolean)
                CKG.MouseA.UseContextAddRowA = value
            End Set
        End Property

        Public Property UseContextAddCol As Boolean
            Get
                Return CKG.MouseA.UseContextAddColA
            End Get
            Set(value As Boolean)
                CKG.MouseA.UseContextAddColA = value
            End Set
        End Property


        Public Property UseContextDelRow As Boolean
            Get
                Return CKG.MouseA.UseContextDelRowA
            End Get
            Set(value As Boolean)
                CKG.MouseA.UseContextDelRowA = value
            End Set
        End Property

        Public Property UseContextDelCol As Boolean
            Get
                Return CKG.MouseA.UseContextDelColA
            End Get
            Set(value As Boolean)
                CKG.MouseA.UseContextDelColA = value
            End Set
        End Property

        Public Property UseContextAddComment As Boolean
            Get
                Return CKG.MouseA.UseContextAddCommentA
            End Get
            Set(value As Boolean)
                CKG.MouseA.UseContextAddCommentA = value
            End Set
        End Property

        Public Property UseContextDelComment As Boolean
            Get
                Return CKG.MouseA.UseContextDelCommentA
            End Get
            Set(value As Boolean)
                CKG.MouseA.UseContextDelCommentA = value
            End Set
        End Property

        ''' <summary>
        ''' Write-only group setter that writes Use_AutoAdjustA plus all 26 key flags on FocusingA
        ''' to the same value. Setting it False and then UseKey_Ctrl_C True, for example, leaves
        ''' only Ctrl+C enabled among these keys.
        ''' </summary>
        Public WriteOnly Property UseKeyAll As Boolean
            Set(value As Boolean)
                ' Same flag that UseContextMenuAll sets; whichever group setter runs last wins.
                CKG.FocusingA.Use_AutoAdjustA = value
                CKG.FocusingA.UseKey_Ctrl_AA = value
                CKG.FocusingA.UseKey_Ctrl_XA = value
                CKG.FocusingA.UseKey_Ctrl_CA = value
                CKG.FocusingA.UseKey_Ctrl_VA = value
                CKG.FocusingA.UseKey_Ctrl_UpA = value
                CKG.FocusingA.UseKey_Ctrl_DownA = value
                CKG.FocusingA.UseKey_Ctrl_LeftA = value
                CKG.FocusingA.UseKey_Ctrl_RightA = value
                CKG.FocusingA.UseKey_Ctrl_Shift_UpA = value
                CKG.FocusingA.UseKey_Ctrl_Shift_DownA = value
                CKG.FocusingA.UseKey_Ctrl_Shift_LeftA = value
                CKG.FocusingA.UseKey_Ctrl_Shift_RightA = value
                CKG.FocusingA.UseKey_Shift_UpA = value
                CKG.FocusingA.UseKey_Shift_DownA = value
                CKG.FocusingA.UseKey_Shift_LeftA = value
                CKG.FocusingA.UseKey_Shift_RightA = value
                CKG.FocusingA.UseKey_UpA = value
                CKG.FocusingA.UseKey_DownA = value
                CKG.FocusingA.UseKey_LeftA = value
                CKG.FocusingA.UseKey_RightA = value
                CKG.FocusingA.UseKey_DeleteA = value
                CKG.FocusingA.UseKey_HomeA = value
                CKG.FocusingA.UseKey_EndA = value
                CKG.FocusingA.UseKey_PageUpA = value
                CKG.FocusingA.UseKey_PageDownA = value
                CKG.FocusingA.UseKey_F4A = value
            End Set
        End Property

        ''' <summary>
        ''' Readable view of the flag that both group setters write, so it reports the value of
        ''' whichever of them ran most recently unless it was set directly afterwards.
        ''' </summary>
        Public Property Use_AutoAdjust As Boolean
            Get
                Return CKG.FocusingA.Use_AutoAdjustA
            End Get
            Set(value As Boolean)
                CKG.FocusingA.Use_AutoAdjustA = value
            End Set
        End Property

        Public Property UseKey_Ctrl_A As Boolean
            Get
                Return CKG.FocusingA.UseKey_Ctrl_AA
            End Get
            Set(value As Boolean)
                CKG.FocusingA.UseKey_Ctrl_AA = value
            End Set
        End Property

        Public Property UseKey_Ctrl_X As Boolean
            Get
                Return CKG.FocusingA.UseKey_Ctrl_XA
            End Get
            Set(value As Boolean)
                CKG.FocusingA.UseKey_Ctrl_XA = value
            End Set
        End Property

        Public Property UseKey_Ctrl_C As Boolean
            Get
                Return CKG.FocusingA.UseKey_Ctrl_CA
            End Get
            Set(value As Boolean)
                CKG.FocusingA.UseKey_Ctrl_CA = value
            End Set
        End Property

        Public Property UseKey_Ctrl_V As Boolean
            Get
                Return CKG.FocusingA.UseKey_Ctrl_VA
            End Get
            Set(value As Boolean)
                CKG.FocusingA.UseKey_Ctrl_VA = value
            End Set
        End Property

        Public Property UseKey_Ctrl_Up As Boolean
            Get
                Return CKG.FocusingA.UseKey_Ctrl_UpA
            End Get
            Set(value As Boolean)
                CKG.FocusingA.UseKey_Ctrl_UpA = value
            End Set
        End Property

        Public Property UseKey_Ctrl_Down As Boolean
            Get
                Return CKG.FocusingA.UseKey_Ctrl_DownA
            End Get
            Set(value As Boolean)
                CKG.FocusingA.UseKey_Ctrl_DownA = value
            End Set
        End Property

        Public Property UseKey_Ctrl_Left As Boolean
            Get
                Return CKG.FocusingA.UseKey_Ctrl_LeftA
            End Get
            Set(value As Boolean)
                CKG.FocusingA.UseKey_Ctrl_LeftA = value
            End Set
        End Property

        Public Property UseKey_Ctrl_Right As Boolean
            Get
                Return CKG.FocusingA.UseKey_Ctrl_RightA
            End Get
            Set(value As Boolean)
                CKG.FocusingA.UseKey_Ctrl_RightA = value
            End Set
        End Property

        Public Property UseKey_Ctrl_Shift_Up As Boolean
            Get
                Return CKG.FocusingA.UseKey_Ctrl_Shift_UpA
            End Get
            Set(value As Boolean)
                CKG.FocusingA.UseKey_Ctrl_Shift_UpA = value
            End Set
        End Property

        Public Property UseKey_Ctrl_Shift_Down As Boolean
            Get
                Return CKG.FocusingA.UseKey_Ctrl_Shift_DownA
            End Get
            Set(value As Boolean)
                CKG.FocusingA.UseKey_Ctrl_Shift_DownA = value
            End Set
        End Property

        Public Property UseKey_Ctrl_Shift_Left As Boolean
            Get
                Return CKG.FocusingA.UseKey_Ctrl_Shift_LeftA
            End Get
            Set(value As Boolean)
                CKG.FocusingA.UseKey_Ctrl_Shift_LeftA = value
            End Set
        End Property

        Public Property UseKey_Ctrl_Shift_Right As Boolean
            Get
                Return CKG.FocusingA.UseKey_Ctrl_Shift_RightA
            End Get
            Set(value As Boolean)
                CKG.FocusingA.UseKey_Ctrl_Shift_RightA = value
            End Set
        End Property

        Public Property UseKey_Shift_Up As Boolean
            Get
                Return CKG.FocusingA.UseKey_Shift_UpA
            End Get
            Set(value As Boolean)
                CKG.FocusingA.UseKey_Shift_UpA = value
            End Set
        End Property

        Public Property UseKey_Shift_Down As Boolean
            Get
                Return CKG.FocusingA.UseKey_Shift_DownA
            End Get
            Set(value As Boolean)
                CKG.FocusingA.UseKey_Shift_DownA = value
            End Set
        End Property

        Public Property UseKey_Shift_Left As Boolean
            Get
                Return CKG.FocusingA.UseKey_Shift_LeftA
            End Get
            Set(value As Boolean)
                CKG.FocusingA.UseKey_Shift_LeftA = value
            End Set
        End Property

        Public Property UseKey_Shift_Right As Boolean
            Get
                Return CKG.FocusingA.UseKey_Shift_RightA
            End Get
            Set(value As Boolean)
                CKG.FocusingA.UseKey_Shift_RightA = value
            End Set
        End Property

        Public Property UseKey_Up As Boolean
            Get
                Return CKG.FocusingA.UseKey_UpA
            End Get
            Set(value As Boolean)
                CKG.FocusingA.UseKey_UpA = value
            End Set
        End Property

        Public Property UseKey_Down As Boolean
            Get
                Return CKG.FocusingA.UseKey_DownA
            End Get
            Set(value As Boolean)
                CKG.FocusingA.UseKey_DownA = value
            End Set
        End Property

        Public Property UseKey_Left As Boolean
            Get
                Return CKG.FocusingA.UseKey_LeftA
            End Get
            Set(value As Boolean)
                CKG.FocusingA.UseKey_LeftA = value
            End Set
        End Property

        Public Property UseKey_Right As Boolean
            Get
                Return CKG.FocusingA.UseKey_RightA
            End Get
            Set(value As Boolean)
                CKG.FocusingA.UseKey_RightA = value
            End Set
        End Property

        Public Property UseKey_Delete As Boolean
            Get
                Return CKG.FocusingA.UseKey_DeleteA
            End Get
            Set(value As Boolean)
                CKG.FocusingA.UseKey_DeleteA = value
            End Set
        End Property

        Public Property UseKey_Home As Boolean
            Get
                Return CKG.FocusingA.UseKey_HomeA
            End Get
            Set(value As Boolean)
                CKG.FocusingA.UseKey_HomeA = value
            End Set
        End Property

        Public Property UseKey_End As Boolean
            Get
                Return CKG.FocusingA.UseKey_EndA
            End Get
            Set(value As Boolean)
                CKG.FocusingA.UseKey_EndA = value
            End Set
        End Property

        Public Property UseKey_PageUp As Boolean
            Get
                Return CKG.FocusingA.UseKey_PageUpA
            End Get
            Set(value As Boolean)
                CKG.FocusingA.UseKey_PageUpA = value
            End Set
        End Property

        Public Property UseKey_PageDown As Boolean
            Get
                Return CKG.FocusingA.UseKey_PageDownA
            End Get
            Set(value As Boolean)
                CKG.FocusingA.UseKey_PageDownA = value
            End Set
        End Property

        Public Property UseKey_F4 As Boolean
            Get
                Return CKG.FocusingA.UseKey_F4A
            End Get
            Set(value As Boolean)
                CKG.FocusingA.UseKey_F4A = value
            End Set
        End Property

        ''' <summary>
        ''' Unlike the Boolean options, this reads an enum-typed member of MouseA directly, with no
        ''' conversion in either direction.
        ''' </summary>
        Public Property Resizing As ResizingMethods
            Get
                Return CKG.MouseA.Resizing
            End Get
            Set(value As ResizingMethods)
                CKG.MouseA.Resizing = value
            End Set
        End Property

        ''' <summary>
        ''' No stored enum backs this property; the value is derived each time from the two Boolean
        ''' scroll-bar flags on DicGrid, and the setter writes those flags back.
        ''' </summary>
        Public Property Scrolling As ScrollMethods
            Get
                Select Case True
                    ' The horizontal flag is tested first, then the vertical one. For example,
                    ' HScrollBarEnabled True with VScrollBarEnabled False yields Horizontal, and
                    ' both False yields None.
                    Case CKG.DicGrid.HScrollBarEnabled = True
                        Select Case True
                            Case CKG.DicGrid.VScrollBarEnabled = True
                                ' Inside a VB property Get, assigning to the property's own name
                                ' sets the return value rather than calling the setter or
                                ' recursing.
                                Scrolling = ScrollMethods.Both
                            Case Else
                                Scrolling = ScrollMethods.Horizontal
                        End Select
                    Case Else
                        Select Case True
                            Case CKG.DicGrid.VScrollBarEnabled = True
                                Scrolling = ScrollMethods.Vertical
                            Case Else
                                Scrolling = ScrollMethods.None
                        End Select
                End Select
            End Get
            Set(value As ScrollMethods)
                ' Each of the four named values sets both flags together. A value outside these
                ' cases matches no branch and leaves both flags unchanged, without raising an
                ' error.
                Select Case value
                    Case ScrollMethods.Both
                        CKG.DicGrid.HScrollBarEnabled = True
                        CKG.DicGrid.VScrollBarEnabled = True
                    Case ScrollMethods.Horizontal
                        CKG.DicGrid.HScrollBarEnabled = True
                        CKG.DicGrid.VScrollBarEnabled = False
                    Case ScrollMethods.Vertical
                        CKG.DicGrid.HScrollBarEnabled = False
                        CKG.DicGrid.VScrollBarEnabled = True
                    Case ScrollMethods.None
                        CKG.DicGrid.HScrollBarEnabled = False
                        CKG.DicGrid.VScrollBarEnabled = False
                End Select
            End Set
        End Property

        Public Property Focusing As FocusingMethods
            Get
                Return CKG.FocusingA.FocusingMethod
            End Get
            Set(value As FocusingMethods)
                CKG.FocusingA.FocusingMethod = value
            End Set
        End Property

        Public Property SelectionMethod As SelectionMethods
            Get
                Return CKG.FocusingA.SelectionMethod
            End Get
            Set(value As SelectionMethods)
                CKG.FocusingA.SelectionMethod = value
            End Set
        End Property


        ''' <summary>
        ''' This option is held directly on the RaltaLia rather than on one of its sub-objects.
        ''' </summary>
        Public Property DrawingWithScrolling As Boolean
            Get
                Return CKG.DrawWithScrolling
            End Get
            Set(value As Boolean)
                CKG.DrawWithScrolling = value
            End Set
        End Property


        ''' <summary>
        ''' Reached through MouseA.SizeAdjuster, so it depends on that nested object existing when
        ''' this property is read or written.
        ''' </summary>
        Public Property DrawingWithResizing As Boolean
            Get
                Return CKG.MouseA.SizeAdjuster.DrawWithResizing
            End Get
            Set(value As Boolean)
                CKG.MouseA.SizeAdjuster.DrawWithResizing = value
            End Set
        End Property

        ''' <summary>
        ''' The step sizes live on DrawingA, while the scroll bars are switched on and off through
        ''' DicGrid via Scrolling. Values pass through unchecked here.
        ''' </summary>
        Public Property VScrollBarSmallChange As Integer
            Get
                Return CKG.DrawingA.VScrollBarSmallChange
            End Get
            Set(value As Integer)
                CKG.DrawingA.VScrollBarSmallChange = value
            End Set
        End Property

        Public Property HScrollBarSmallChange As Integer
            Get
                Return CKG.DrawingA.HScrollBarSmallChange
            End Get
            Set(value As Integer)
                CKG.DrawingA.HScrollBarSmallChange = value
            End Set
        End Property

        Public Property VScrollBarLargeChange As Integer
            Get
                Return CKG.DrawingA.VScrollBarLargeChange
            End Get
            Set(value As Integer)
                CKG.DrawingA.VScrollBarLargeChange = value
            End Set
        End Property

        Public Property HScrollBarLargeChange As Integer
            Get
                Return CKG.DrawingA.HScrollBarLargeChange
            End Get
            Set(value As Integer)
                CKG.DrawingA.HScrollBarLargeChange = value
            End Set
        End Property

        ''' <summary>
        ''' Forwards to FocusingA.EnterEditableMethod; the enum is passed through unchanged.
        ''' </summary>
        Public Property EnterEditableMethod As EnterEditableMethods
            Get
                Return CKG.FocusingA.EnterEditableMethod
            End Get
            Set(value As EnterEditableMethods)
                CKG.FocusingA.EnterEditableMethod = value
            End Set
        End Property

        ''' <summary>
        ''' The public name differs from the backing member, MovingDirectionOfFocus on FocusingA,
        ''' which a search by name must account for.
        ''' </summary>
        Public Property MoveFocusWhenEnterKey As MovingDirectionFocus
            Get
                Return CKG.FocusingA.MovingDirectionOfFocus
            End Get
            Set(value As MovingDirectionFocus)
                CKG.FocusingA.MovingDirectionOfFocus = value
            End Set
        End Property

        ''' <summary>
        ''' The three sorting options below forward to the Sorting member of the RaltaLia without
        ''' any cross-checks among them.
        ''' </summary>
        Public Property SortByMouse As SortByMouseMethods
            Get
                Return CKG.Sorting.SortByMouse
            End Get
            Set(value As SortByMouseMethods)
                CKG.Sorting.SortByMouse = value
            End Set
        End Property

        Public Property SortTypeByMouse As SortType
            Get
                Return CKG.Sorting.SortTypeByMouse
            End Get
            Set(value As SortType)
                CKG.Sorting.SortTypeByMouse = value
            End Set
        End Property

        Public Property UseLastOrder As Boolean
            Get
                Return CKG.Sorting.UseLastOrder
            End Get
            Set(value As Boolean)
                CKG.Sorting.UseLastOrder = value
            End Set
        End Property

        ''' <summary>
        ''' Stored on MouseA alongside the other mouse-driven options.
        ''' </summary>
        Public Property CanShowCellToolTip As Boolean
            Get
                Return CKG.MouseA.CanShowCellToolTip
            End Get
            Set(value As Boolean)
                CKG.MouseA.CanShowCellToolTip = value
            End Set
        End Property


        Public Property Panning As Boolean
            Get
                Return CKG.DrawingA.PanningA
            End Get
            Set(value As Boolean)
                CKG.DrawingA.PanningA = value
            End Set
        End Property

        ''' <summary>
        ''' This is the only setter in the class that validates its input before storing it.
        ''' </summary>
        Public Property PanSpeed As Integer
            Get
                Return CKG.DrawingA.PanSpeedA
            End Get
            Set(value As Integer)
                ' Accepts 1 through 20 inclusive. For example, 0 or 21 throws, while 1 and 20 are
                ' stored. On rejection, PanSpeedA keeps its old value and the message text comes
                ' from the resource entry Err011 through ResMan. Because Or does not
                ' short-circuit, both comparisons are always evaluated, which is harmless here.
                If value < 1 Or value > 20 Then Throw New ArgumentException(CKG.ResMan.GetString("Err011"))
                CKG.DrawingA.PanSpeedA = value
            End Set
        End Property

        ''' <summary>
        ''' Stored on MouseA with no range check, unlike PanSpeed, so any Integer the caller
        ''' supplies reaches MouseWheelSpeedA.
        ''' </summary>
        Public Property MouseWheelSpeed As Integer
            Get
                Return CKG.MouseA.MouseWheelSpeedA
            End Get
            Set(value As Integer)
                CKG.MouseA.MouseWheelSpeedA = value
            End Set
        End Property

        ''' <summary>
        ''' Forwards to UpdateOnLeaveA on FocusingA, like the key and focus options.
        ''' </summary>
        Public Property UpdateOnLeave As Boolean
            Get
                Return CKG.FocusingA.UpdateOnLeaveA
            End Get
            Set(value As Boolean)
                CKG.FocusingA.UpdateOnLeaveA = value
            End Set
        End Property

        ''' <summary>
        ''' Keeps the reference without copying or checking it. A Nothing argument is accepted here,
        ''' but the first property access then fails with a NullReferenceException.
        ''' </summary>
        Sub New(RaltaLiaA As RaltaLia)
            Me.CKG = RaltaLiaA
        End Sub

        ''' <summary>
        ''' Like the other mouse options, this forwards straight to a flag on MouseA.
        ''' </summary>
        Public Property ScrollByDrag As Boolean
            Get
                Return CKG.MouseA.ScrollByDragA
            End Get
            Set(value As Boolean)
                CKG.MouseA.ScrollByDragA = value
            End Set
        End Property
    End Class
End Namespace
