' Applies one line style to a chosen border of a rectangular block of grid cells, given as display
' row and column positions. Those positions are mapped through _rowOrder and _columnOrder whenever
' cell details are read, but are passed unchanged to SetCellProperty along with the edge and the
' style. Outer borders also restyle the touching edge of the cell just outside the block when that
' cell's style already has a line. Inside borders consult _mergedRanges so that lines land on the
' outer edges of merged blocks lying within the selection. An out-of-range style is reported
' through the ErrorInfo event instead of being applied.
Partial Public Class grdView
	Inherits Control

#Region "Private Variables"

#End Region



#Region "Cell and Range Methods"

	'''<summary>
	''' Sets the border line style for a cell or range of selected Cells
	''' </summary>
	''' <param name="startRow">Starting Row</param>
	''' <param name="startCol">Starting Col</param>
	''' <param name="endRow">Ending Row</param>
	''' <param name="endCol">Ending Col</param>
	''' <value>LineStyle</value>
	Private WriteOnly Property RangeBorderStyle(ByVal startRow As Integer, ByVal startCol As Integer, ByVal endRow As Integer, ByVal endCol As Integer, ByVal border As CellBorders) As LineStyle
		Set(ByVal Value As LineStyle)
			' Inside borders need at least two cells along the affected direction: a one-row block
			' has no horizontal inside line and a one-column block has no vertical one, so those
			' requests end here with nothing changed.
			Select Case border
				Case CellBorders.Inside
					If startRow = endRow AndAlso startCol = endCol Then Exit Property
					' MergeIndex -1 marks an unmerged cell. When both corners share one merged range
					' index, the whole range is a single merged cell and has no inside lines to
					' set.
					If (_rows(_rowOrder(startRow)).CellDetails(_columnOrder(startCol)).MergeIndex <> -1) And _rows(_rowOrder(startRow)).CellDetails(_columnOrder(startCol)).MergeIndex = _rows(_rowOrder(endRow)).CellDetails(_columnOrder(endCol)).MergeIndex Then Exit Property
				Case CellBorders.InsideVertical
					If startCol = endCol Then Exit Property
					' Same merged-block test as for Inside: if both corners share a merge index
					' other than -1, the block is one merged cell.
					If (_rows(_rowOrder(startRow)).CellDetails(_columnOrder(startCol)).MergeIndex <> -1) And _rows(_rowOrder(startRow)).CellDetails(_columnOrder(startCol)).MergeIndex = _rows(_rowOrder(endRow)).CellDetails(_columnOrder(endCol)).MergeIndex Then Exit Property
				Case CellBorders.InsideHorizontal
					If startRow = endRow Then Exit Property
					If (_rows(_rowOrder(startRow)).CellDetails(_columnOrder(startCol)).MergeIndex <> -1) And _rows(_rowOrder(startRow)).CellDetails(_columnOrder(startCol)).MergeIndex = _rows(_rowOrder(endRow)).CellDetails(_columnOrder(endCol)).MergeIndex Then Exit Property

			End Select

			Dim aroundRow, aroundCol, leftRow, topCol, rightRow, bottomCol, diagUpRow, diagUpCol, diagDownRow, diagDownCol, insideRow, insideCol, vertRow, vertCol, horzRow, horzCol As Integer

			' This check runs only after the guards above, so a request they reject ends silently
			' even with a bad Value. Only styles 0 through 3 are accepted; anything else sets
			' _errorCode 600, looks up its message and raises ErrorInfo without touching any cell.
			If Value < 0 OrElse Value > 3 Then
				_errorCode = 600
				_errorMessage = GetErrorMessage(_errorCode)
				RaiseEvent ErrorInfo(Me, New ErrorInfoEventArgs(_errorCode, _errorMessage))
				Exit Property
			End If

			' Left writes BorderEdge.Start, Right writes Body, Top writes Header and Bottom writes
			' Footer, and Around runs those four passes together. The diagonal cases write Total
			' and Flush.
			Select Case border
				Case CellBorders.Around
					For aroundRow = startRow To endRow
						SetCellProperty(aroundRow, startCol, BorderEdge.Start, Value)
						' The cell left of the block is rewritten only when it exists (startCol >
						' 0) and its style, found through its BorderIndex in CellStyles, has a
						' LeftStyle other than None. A neighbour with None keeps None.
						If startCol > 0 Then
							If CellStyles(_rows(_rowOrder(aroundRow)).CellDetails(_columnOrder(startCol - 1)).BorderIndex).LeftStyle <> LineStyle.None Then
								SetCellProperty(aroundRow, startCol - 1, BorderEdge.Body, Value)
							End If
						End If
						SetCellProperty(aroundRow, endCol, BorderEdge.Body, Value)
						' With _columnCount 5 and endCol 4 there is no column 5, so this step is
						' skipped. Otherwise column endCol + 1 gets its Start edge only if its
						' style's TopStyle is not None.
						If endCol < Me._columnCount - 1 Then
							If CellStyles(_rows(_rowOrder(aroundRow)).CellDetails(_columnOrder(endCol + 1)).BorderIndex).TopStyle <> LineStyle.None Then
								SetCellProperty(aroundRow, endCol + 1, BorderEdge.Start, Value)
							End If
						End If
					Next
					For aroundCol = startCol To endCol
						SetCellProperty(startRow, aroundCol, BorderEdge.Header, Value)
						' The row above is updated only when startRow > 0 and its style's
						' RightStyle is not None; the row below likewise needs endRow < _rowCount
						' - 1 and a BottomStyle other than None.
						If startRow > 0 Then
							If CellStyles(_rows(_rowOrder(startRow - 1)).CellDetails(_columnOrder(aroundCol)).BorderIndex).RightStyle <> LineStyle.None Then
								SetCellProperty(startRow - 1, aroundCol, BorderEdge.Footer, Value)
							End If
						End If
						SetCellProperty(endRow, aroundCol, BorderEdge.Footer, Value)
						If endRow < Me._rowCount - 1 Then
							If CellStyles(_rows(_rowOrder(endRow + 1)).CellDetails(_columnOrder(aroundCol)).BorderIndex).BottomStyle <> LineStyle.None Then
								SetCellProperty(endRow + 1, aroundCol, BorderEdge.Header, Value)
							End If
						End If
					Next
				' Each single-side case repeats the matching pass of Around, including the
				' conditional update of the neighbour outside the block.
				Case CellBorders.Left
					For leftRow = startRow To endRow
						SetCellProperty(leftRow, startCol, BorderEdge.Start, Value)
						If startCol > 0 Then
							If CellStyles(_rows(_rowOrder(leftRow)).CellDetails(_columnOrder(startCol - 1)).BorderIndex).LeftStyle <> LineStyle.None Then
								SetCellProperty(leftRow, startCol - 1, BorderEdge.Body, Value)
							End If
						End If
					Next
				Case CellBorders.Top
					For topCol = startCol To endCol
						SetCellProperty(startRow, topCol, BorderEdge.Header, Value)
						If startRow > 0 Then
							If CellStyles(_rows(_rowOrder(startRow - 1)).CellDetails(_columnOrder(topCol)).BorderIndex).RightStyle <> LineStyle.None Then
								SetCellProperty(startRow - 1, topCol, BorderEdge.Footer, Value)
							End If
						End If
					Next
				Case CellBorders.Right
					For rightRow = startRow To endRow
						SetCellProperty(rightRow, endCol, BorderEdge.Body, Value)
						If endCol < Me._columnCount - 1 Then
							If CellStyles(_rows(_rowOrder(rightRow)).CellDetails(_columnOrder(endCol + 1)).BorderIndex).TopStyle <> LineStyle.None Then
								SetCellProperty(rightRow, endCol + 1, BorderEdge.Start, Value)
							End If
						End If
					Next
				Case CellBorders.Bottom
					For bottomCol = startCol To endCol
						SetCellProperty(endRow, bottomCol, BorderEdge.Footer, Value)
						If endRow < Me._rowCount - 1 Then
							If CellStyles(_rows(_rowOrder(endRow + 1)).CellDetails(_columnOrder(bottomCol)).BorderIndex).BottomStyle <> LineStyle.None Then
								SetCellProperty(endRow + 1, bottomCol, BorderEdge.Header, Value)
							End If
						End If
					Next
				' Every cell in the block gets its own diagonal, with no neighbour or merge
				' handling.
				Case CellBorders.DiagonalUp
					For diagUpRow = startRow To endRow
						For diagUpCol = startCol To endCol
							SetCellProperty(diagUpRow, diagUpCol, BorderEdge.Total, Value)
						Next
					Next
				Case CellBorders.DiagonalDown
					For diagDownRow = startRow To endRow
						For diagDownCol = startCol To endCol
							SetCellProperty(diagDownRow, diagDownCol, BorderEdge.Flush, Value)
						Next
					Next
				Case CellBorders.Inside
					' Walks each vertically adjacent pair (insideRow, insideRow + 1) in every
					' column, writing the upper cell's Footer and the lower cell's Header. Example
					' with rows 0 to 3 and a merge over rows 1 to 2: Footer of row 0 and Header of
					' row 1, then Footer of row 2 and Header of row 1 again, then Footer of row 2
					' again and Header of row 3. The line between rows 1 and 2 is never set.
					For insideRow = startRow To endRow - 1
						For insideCol = startCol To endCol
							'first do horizontal borders
							If _rows(_rowOrder(insideRow)).CellDetails(_columnOrder(insideCol)).MergeIndex = -1 Then
								SetCellProperty(insideRow, insideCol, BorderEdge.Footer, Value)
							Else
								' A merged upper cell gets a line only when its merged range
								' starts at or after startRow and ends before endRow, and the
								' Footer goes on that range's EndRow. A merge that runs past
								' endRow gets no line here.
								If _mergedRanges(_rows(_rowOrder(insideRow)).CellDetails(_columnOrder(insideCol)).MergeIndex).Range.StartRow >= startRow And _mergedRanges(_rows(_rowOrder(insideRow)).CellDetails(_columnOrder(insideCol)).MergeIndex).Range.EndRow < endRow Then
									SetCellProperty(_mergedRanges(_rows(_rowOrder(insideRow)).CellDetails(_columnOrder(insideCol)).MergeIndex).Range.EndRow, insideCol, BorderEdge.Footer, Value)
								End If
							End If

							If _rows(_rowOrder(insideRow + 1)).CellDetails(_columnOrder(insideCol)).MergeIndex = -1 Then
								SetCellProperty(insideRow + 1, insideCol, BorderEdge.Header, Value)
							Else
								' A merged lower cell is handled the other way round: its range
								' must start after startRow and end at or before endRow, and the
								' Header goes on the range's StartRow.
								If _mergedRanges(_rows(_rowOrder(insideRow + 1)).CellDetails(_columnOrder(insideCol)).MergeIndex).Range.StartRow > startRow And _mergedRanges(_rows(_rowOrder(insideRow + 1)).CellDetails(_columnOrder(insideCol)).MergeIndex).Range.EndRow <= endRow Then
									SetCellProperty(_mergedRanges(_rows(_rowOrder(insideRow + 1)).CellDetails(_columnOrder(insideCol)).MergeIndex).Range.StartRow, insideCol, BorderEdge.Header, Value)
								End If
							End If

						Next insideCol
					Next insideRow

					' Vertical pass over each column pair (insideCol, insideCol + 1), writing Body
					' on the left cell and Start on the right. Merged cells use the same
					' containment rules as the horizontal pass, with StartColumn and EndColumn
					' checked against startCol and endCol.
					For insideCol = startCol To endCol - 1
						For insideRow = startRow To endRow
							'first do vertical borders
							If _rows(_rowOrder(insideRow)).CellDetails(_columnOrder(insideCol)).MergeIndex = -1 Then
								SetCellProperty(insideRow, insideCol, BorderEdge.Body, Value)
							Else
								If _mergedRanges(_rows(_rowOrder(insideRow)).CellDetails(_columnOrder(insideCol)).MergeIndex).Range.StartColumn >= startCol And _mergedRanges(_rows(_rowOrder(insideRow)).CellDetails(_columnOrder(insideCol)).MergeIndex).Range.EndColumn < endCol Then
									SetCellProperty(insideRow, _mergedRanges(_rows(_rowOrder(insideRow)).CellDetails(_columnOrder(insideCol)).MergeIndex).Range.EndColumn, BorderEdge.Body, Value)
								End If
							End If

							If _rows(_rowOrder(insideRow)).CellDetails(_columnOrder(insideCol + 1)).MergeIndex = -1 Then
								SetCellProperty(insideRow, insideCol + 1, BorderEdge.Start, Value)
							Else
								If _mergedRanges(_rows(_rowOrder(insideRow)).CellDetails(_columnOrder(insideCol + 1)).MergeIndex).Range.StartColumn > startCol And _mergedRanges(_rows(_rowOrder(insideRow)).CellDetails(_columnOrder(insideCol + 1)).MergeIndex).Range.EndColumn <= endCol Then
									SetCellProperty(insideRow, _mergedRanges(_rows(_rowOrder(insideRow)).CellDetails(_columnOrder(insideCol + 1)).MergeIndex).Range.StartColumn, BorderEdge.Start, Value)
								End If
							End If


						Next
					Next

				' Same per-pair rules as the vertical pass of Inside, covering column pairs from
				' startCol up to endCol - 1 in every row of the block.
				Case CellBorders.InsideVertical
					For vertCol = startCol To endCol - 1
						For vertRow = startRow To endRow
							If _rows(_rowOrder(vertRow)).CellDetails(_columnOrder(vertCol)).MergeIndex = -1 Then
								SetCellProperty(vertRow, vertCol, BorderEdge.Body, Value)
							Else
								If _mergedRanges(_rows(_rowOrder(vertRow)).CellDetails(_columnOrder(vertCol)).MergeIndex).Range.StartColumn >= startCol And _mergedRanges(_rows(_rowOrder(vertRow)).CellDetails(_columnOrder(vertCol)).MergeIndex).Range.EndColumn < endCol Then
									SetCellProperty(vertRow, _mergedRanges(_rows(_rowOrder(vertRow)).CellDetails(_columnOrder(vertCol)).MergeIndex).Range.EndColumn, BorderEdge.Body, Value)
								End If
							End If

							If _rows(_rowOrder(vertRow)).CellDetails(_columnOrder(vertCol + 1)).MergeIndex = -1 Then
								SetCellProperty(vertRow, vertCol + 1, BorderEdge.Start, Value)
							Else
								If _mergedRanges(_rows(_rowOrder(vertRow)).CellDetails(_columnOrder(vertCol + 1)).MergeIndex).Range.StartColumn > startCol And _mergedRanges(_rows(_rowOrder(vertRow)).CellDetails(_columnOrder(vertCol + 1)).MergeIndex).Range.EndColumn <= endCol Then
									SetCellProperty(vertRow, _mergedRanges(_rows(_rowOrder(vertRow)).CellDetails(_columnOrder(vertCol + 1)).MergeIndex).Range.StartColumn, BorderEdge.Start, Value)
								End If
							End If

						Next
					Next

				' Same per-pair rules as the horizontal pass of Inside, covering row pairs from
				' startRow up to endRow - 1 in every column of the block.
				Case CellBorders.InsideHorizontal

					For horzRow = startRow To endRow - 1
						For horzCol = startCol To endCol

							If _rows(_rowOrder(horzRow)).CellDetails(_columnOrder(horzCol)).MergeIndex = -1 Then
								SetCellProperty(horzRow, horzCol, BorderEdge.Footer, Value)
							Else
								If _mergedRanges(_rows(_rowOrder(horzRow)).CellDetails(_columnOrder(horzCol)).MergeIndex).Range.StartRow >= startRow And _mergedRanges(_rows(_rowOrder(horzRow)).CellDetails(_columnOrder(horzCol)).MergeIndex).Range.EndRow < endRow Then
									SetCellProperty(_mergedRanges(_rows(_rowOrder(horzRow)).CellDetails(_columnOrder(horzCol)).MergeIndex).Range.EndRow, horzCol, BorderEdge.Footer, Value)
								End If
							End If

							If _rows(_rowOrder(horzRow + 1)).CellDetails(_columnOrder(horzCol)).MergeIndex = -1 Then
								SetCellProperty(horzRow + 1, horzCol, BorderEdge.Header, Value)
							Else
								If _mergedRanges(_rows(_rowOrder(horzRow + 1)).CellDetails(_columnOrder(horzCol)).MergeIndex).Range.StartRow > startRow And _mergedRanges(_rows(_rowOrder(horzRow + 1)).CellDetails(_columnOrder(horzCol)).MergeIndex).Range.EndRow <= endRow Then
									SetCellProperty(_mergedRanges(_rows(_rowOrder(horzRow + 1)).CellDetails(_columnOrder(horzCol)).MergeIndex).Range.StartRow, horzCol, BorderEdge.Header, Value)
								End If
							End If

						Next
					Next
			End Select

		End Set
	End Property

#End Region

End Class
