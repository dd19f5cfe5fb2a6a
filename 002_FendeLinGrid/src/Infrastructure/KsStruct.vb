Option Explicit On
Option Strict On

Namespace Infrastructure
    ''' <summary>
    ''' 結合情報を提供します。
    ''' </summary>
    Friend Structure MergeInfo
        ''' <summary>
        ''' 結合改の列数
        ''' </summary>
        Friend MergeRight As Integer
        ''' <summary>
        ''' 結合改の行数
        ''' </summary>
        Friend MergeDown As Integer
        ''' <summary>
        ''' 母体行
        ''' </summary>
        Friend MergeRow As Integer
        ''' <summary>
        ''' 母体列
        ''' </summary>
        Friend MergeCol As Integer
        ''' <summary>
        ''' Neither this field nor MergeOrgDown is read by IsMerge, IsMerged or IsMergeOrMerged, so
        ''' the merge tests below depend only on MergeRight, MergeDown, MergeRow and MergeCol.
        ''' </summary>
        Friend MergeOrgRight As Integer '結合前の列数 ※ここが動いたらKSまで通達
        Friend MergeOrgDown As Integer '結合前の行数 ※ここが動いたらKSまで通達

        ''' <summary>
        ''' 結合改であることを返します。
        ''' </summary>
        Friend Function IsMerge() As Boolean
            ' A merge parent spans at least one extra column or row.
            If Me.MergeRight > 0 OrElse Me.MergeDown > 0 Then
                ' Only strictly positive spans count. For example, MergeRight = 2 with MergeDown =
                ' 0 returns True, because the cell covers two more columns in its own row.
                Return True
            Else
                ' Reached when both spans are zero or negative, so a negative span is treated the
                ' same as no span.
                Return False
            End If
        End Function

        ''' <summary>
        ''' 結合された既に結合されたであることを返します。
        ''' </summary>
        Friend Function IsMerged() As Boolean
            ' Cells outside a merge must hold negative MergeRow and MergeCol. A default MergeInfo
            ' has both at 0 and reports True.
            If Me.MergeCol >= 0 OrElse Me.MergeRow >= 0 Then
                ' One nonnegative coordinate is enough. For example, MergeRow = -1 with MergeCol =
                ' 3 still returns True; only MergeRow = -1 and MergeCol = -1 together reach the
                ' False branch.
                Return True
            Else
                ' Reached only when both parent coordinates are negative.
                Return False
            End If
        End Function

        ''' <summary>
        ''' 結合されている（器）であることを返します。
        ''' </summary>
        Friend Function IsMergeOrMerged() As Boolean
            ' OrElse skips IsMerged whenever IsMerge is already True, so a merge parent returns
            ' True whatever its MergeRow and MergeCol hold.
            If Me.IsMerge OrElse Me.IsMerged Then
                Return True
            Else
                ' Requires both spans to be at most 0 and both coordinates to be negative. A new
                ' MergeInfo therefore needs MergeRow and MergeCol set to negative values before
                ' this can return False.
                Return False
            End If
        End Function
    End Structure

    ''' <summary>
    ''' 罫線情報を提供します。
    ''' </summary>
    Friend Structure HasLine

        ''' <summary>
        ''' 上辺の罫線の有無を取得または設定します。
        ''' </summary>
        ''' <value>真（上辺の罫線有）／偽（上辺の罫線無）</value>
        ''' <returns>真（上辺の罫線有）／偽（上辺の罫線無）</returns>
        Friend Top As Boolean

        ''' <summary>
        ''' 左辺の罫線の有無を取得または設定します。
        ''' </summary>
        ''' <value>真（左辺の罫線有）／偽（左辺の罫線無）</value>
        ''' <returns>真（左辺の罫線有）／偽（左辺の罫線無）</returns>
        Friend Left As Boolean

        ''' <summary>
        ''' 右辺の罫線の有無を取得または設定します。
        ''' </summary>
        ''' <value>真（右辺の罫線有）／偽（右辺の罫線無）</value>
        ''' <returns>真（右辺の罫線有）／偽（右辺の罫線無）</returns>
        Friend Right As Boolean


        ''' <summary>
        ''' 下辺の罫線の有無を取得または設定します。
        ''' </summary>
        ''' <value>真（下辺の罫線有）／偽（下辺の罫線無）</value>
        ''' <returns>真（下辺の罫線有）／偽（下辺の罫線無）</returns>
        Friend Bottom As Boolean

        ''' <summary>
        ''' Each of the 16 Top/Left/Right/Bottom combinations maps to exactly one HasLineResult.
        ''' </summary>
        Friend Function Result() As HasLineResult
            ' Each test uses non-short-circuit And, so all four comparisons are evaluated; none
            ' has side effects. The branches are grouped by Top, then by Left, and each pattern
            ' appears in exactly one branch, so the order of the tests does not change the result.
            If Me.Top = True And Me.Left = True And Me.Right = False And Me.Bottom = False Then
                Return FendeLin.Grid.Infrastructure.HasLineResult.TopLeft
            ElseIf Me.Top = True And Me.Left = True And Me.Right = True And Me.Bottom = False Then
                Return FendeLin.Grid.Infrastructure.HasLineResult.TopLeftRight
            ElseIf Me.Top = True And Me.Left = True And Me.Right = False And Me.Bottom = True Then
                Return FendeLin.Grid.Infrastructure.HasLineResult.TopLeftBottom
            ElseIf Me.Top = True And Me.Left = True And Me.Right = True And Me.Bottom = True Then
                ' All four sides set gives All rather than a four-word name.
                Return FendeLin.Grid.Infrastructure.HasLineResult.All
            ElseIf Me.Top = True And Me.Left = False And Me.Right = False And Me.Bottom = False Then
                Return FendeLin.Grid.Infrastructure.HasLineResult.Top
            ElseIf Me.Top = True And Me.Left = False And Me.Right = True And Me.Bottom = False Then
                Return FendeLin.Grid.Infrastructure.HasLineResult.TopRight
            ElseIf Me.Top = True And Me.Left = False And Me.Right = False And Me.Bottom = True Then
                Return FendeLin.Grid.Infrastructure.HasLineResult.TopBottom
            ElseIf Me.Top = True And Me.Left = False And Me.Right = True And Me.Bottom = True Then
                ' Worked trace: Top = True, Left = False, Right = True, Bottom = True fails the
                ' four Left = True tests and the three earlier Left = False tests, then returns
                ' TopRightBottom here.
                Return FendeLin.Grid.Infrastructure.HasLineResult.TopRightBottom
            ElseIf Me.Top = False And Me.Left = True And Me.Right = False And Me.Bottom = False Then
                Return FendeLin.Grid.Infrastructure.HasLineResult.Left
            ElseIf Me.Top = False And Me.Left = True And Me.Right = True And Me.Bottom = False Then
                Return FendeLin.Grid.Infrastructure.HasLineResult.LeftRight
            ElseIf Me.Top = False And Me.Left = True And Me.Right = False And Me.Bottom = True Then
                Return FendeLin.Grid.Infrastructure.HasLineResult.LeftBottom
            ElseIf Me.Top = False And Me.Left = True And Me.Right = True And Me.Bottom = True Then
                Return FendeLin.Grid.Infrastructure.HasLineResult.LeftRightBottom
            ElseIf Me.Top = False And Me.Left = False And Me.Right = True And Me.Bottom = False Then
                ' From here on Top and Left are both False, so only Right and Bottom decide the
                ' result.
                Return FendeLin.Grid.Infrastructure.HasLineResult.Right
            ElseIf Me.Top = False And Me.Left = False And Me.Right = True And Me.Bottom = True Then
                Return FendeLin.Grid.Infrastructure.HasLineResult.RightBottom
            ElseIf Me.Top = False And Me.Left = False And Me.Right = False And Me.Bottom = True Then
                Return FendeLin.Grid.Infrastructure.HasLineResult.Bottom
            ElseIf Me.Top = False And Me.Left = False And Me.Right = False And Me.Bottom = False Then
                ' A default HasLine has every field False and lands here, returning NoLine.
                Return FendeLin.Grid.Infrastructure.HasLineResult.NoLine
            Else
                Throw New InvalidOperationException("An unexpected error has occured.")
            End If
        End Function
    End Structure

End Namespace
