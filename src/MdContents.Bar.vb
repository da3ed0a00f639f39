Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.FileIO

Partial Module MdContents
    '-------------------------------------------------------------------------------
    '　機能：入力項目に応じた説明文を返すファンクション
    '-------------------------------------------------------------------------------
    Public Function ContBar(SprObj As Object, iRow As Integer, iCol As Integer) As String
        ' Builds the help text for the cell at iRow, iCol from its column heading. For dimension
        ' columns it also uses the shape chosen in that row.
        Dim ColM As String
        Dim ColF As String
        ' A worked trace: for a cell under the heading DIM3 in a row whose shape cell reads L,
        ' ColF is DIM3. That is none of the four fixed headings, so control falls to the shape
        ' switch. It takes the L branch and then matches ColD against DIM3, which returns the text
        ' for the L bar's horizontal plate thickness.
        Dim ColD As String
        ' strConts has no initializer, so it starts as Nothing. Each Case path below, including
        ' every Case Else, assigns it. A new branch added without an assignment would hand
        ' Nothing, not an empty string, back to the caller.
        Dim strConts As String

        ' With Option Strict Off, SprObj is late bound. ActiveSheet, Cells and ColumnHeader are
        ' resolved at run time, so an object without them fails only when this runs, not at
        ' compile time.
        With SprObj
            '当該行の１列目と当該列の列ヘッダを取得
            ColM = SprObj.ActiveSheet.Cells(iRow, 0).Text
            ' ColF and ColD both hold the top header row text of the edited column. The INPUT
            ' branch matches it against property names and the shape branches match it against
            ' DIM1 to DIM6. So a DIM column under INPUT, or a property column under a shape, gets
            ' empty text.
            ColF = SprObj.ActiveSheet.ColumnHeader.Cells(0, iCol).Text
            ColD = SprObj.ActiveSheet.ColumnHeader.Cells(0, iCol).Text

            '指定されたセルの説明を設定する
            Select Case ColF
                ' The fixed columns are checked before the shape, so PID, タイトル, MID and TYPE
                ' always get their own text whatever shape the row holds. Headings must match
                ' these literals exactly, or the cell is treated as a shape-dependent column.
                Case "PID"
                    ' Only the PID and MID messages add a trailing value: MsgId here and MsgYb
                    ' below. Both are declared outside this function, so whatever they hold at
                    ' call time ends the returned text.
                    strConts = "梁プロパティのIDを入力して下さい。" & MsgId
                Case "タイトル"
                    ' The タイトル message is the same for every row. It only tells the user that
                    ' shape data is built from the title; this function does not read the title
                    ' cell itself.
                    strConts = "梁プロパティのタイトルを入力して下さい。タイトルから梁形状データを作成します。"
                Case "MID"
                    strConts = "マテリアルのIDを入力して下さい。" & MsgYb
                Case "TYPE"
                    ' The TYPE message names INPUT, the same literal the shape switch below
                    ' compares against the cell at column index 4. Renaming that choice in the
                    ' grid means changing both this message and Case "INPUT" together, or the
                    ' property columns lose their help text.
                    strConts = "梁の断面形状を選択して下さい。断面積等入力を入力する場合は【INPUT】を選択して下さい。"
                ' Every heading that is not one of the four fixed ones lands here: both the
                ' property names used under INPUT and the DIM1 to DIM6 headings used by the
                ' shapes. The help text then depends on the row as well as the column, so the same
                ' DIM2 cell reads differently in an L row and in a TUBE row.
                Case Else
                    ' The shape is read from column index 4 of the same row, so the TYPE column
                    ' must stay at that index. If it moves, every dimension cell falls to Case
                    ' Else and gets empty help text. A shape name not listed here also gives empty
                    ' text.
                    Select Case SprObj.ActiveSheet.Cells(iRow, 4).Text
                        ' For example, a row whose shape cell reads INPUT, edited in the column
                        ' headed ねじり定数, returns the torsion constant text from the list below.
                        Case "INPUT"
                            ' INPUT is the only branch that tests ColF; every shape branch tests
                            ' ColD. Since both were read from the same header cell, either
                            ' variable gives the same result.
                            Select Case ColF
                                ' Under INPUT the section properties are entered directly, so
                                ' headings are matched by property name instead of DIMn.
                                Case "断面積"
                                    strConts = "断面積を入力して下さい。"
                                Case "断面二次Iz"
                                    strConts = "断面２次モーメントI1(Iz)を入力して下さい。"
                                Case "断面二次Iy"
                                    strConts = "断面２次モーメントI2(Iy)を入力して下さい。"
                                Case "ねじり定数"
                                    strConts = "ねじり定数を入力して下さい。"
                                Case "NSM"
                                    strConts = "単位長さあたりの非構造質量を入力して下さい。"
                                Case "C1"
                                    strConts = "応力リカバリ係数C1を入力して下さい。"
                                Case "C2"
                                    strConts = "応力リカバリ係数C2を入力して下さい。"
                                Case "D1"
                                    strConts = "応力リカバリ係数D1を入力して下さい。"
                                Case "D2"
                                    strConts = "応力リカバリ係数D2を入力して下さい。"
                                Case "E1"
                                    strConts = "応力リカバリ係数E1を入力して下さい。"
                                Case "E2"
                                    strConts = "応力リカバリ係数E2を入力して下さい。"
                                Case "F1"
                                    strConts = "応力リカバリ係数F1を入力して下さい。"
                                Case "F2"
                                    strConts = "応力リカバリ係数F2を入力して下さい。"
                                Case "K1"
                                    ' K1 and K2 share one text; both are shear area factors.
                                    strConts = "せん断面積係数を入力して下さい。"
                                Case "K2"
                                    strConts = "せん断面積係数を入力して下さい。"
                                Case "I12"
                                    strConts = "断面２次モーメントをI12入力して下さい。"
                                ' Any heading not in this property list, including a reworded one
                                ' or one with stray spaces, gives empty text rather than an error.
                                Case Else
                                    strConts = ""
                            End Select
                        ' ROD is described by DIM1 alone, the radius, so every other DIMn cell in
                        ' a ROD row gets no help text.
                        Case "ROD"
                            Select Case ColD
                                Case "DIM1"
                                    strConts = "バーの半径を入力して下さい。"
                                Case Else
                                    strConts = ""
                            End Select
                        ' TUBE takes an outer and an inner radius. The wall thickness is
                        ' DIM1−DIM2, for example 20−15 = 5.
                        Case "TUBE"
                            Select Case ColD
                                Case "DIM1"
                                    strConts = "チューブの外半径を入力して下さい。"
                                Case "DIM2"
                                    strConts = "チューブの内半径を入力して下さい。"
                                Case Else
                                    strConts = ""
                            End Select
                        Case "L"
                            Select Case ColD
                                Case "DIM1"
                                    strConts = "L型バーの高さを入力して下さい。"
                                Case "DIM2"
                                    strConts = "L型バーの幅を入力して下さい。"
                                Case "DIM3"
                                    strConts = "L型バーの横板の厚を入力して下さい。"
                                Case "DIM4"
                                    strConts = "L型バーの縦板の厚さを入力して下さい。"
                                Case Else
                                    strConts = ""
                            End Select
                        Case "I"
                            Select Case ColD
                                Case "DIM1"
                                    strConts = "I型バーの高さを入力して下さい。"
                                Case "DIM2"
                                    strConts = "I型バーの下側の幅を入力して下さい。"
                                Case "DIM3"
                                    strConts = "I型バーの上側の幅を入力して下さい。"
                                Case "DIM4"
                                    strConts = "I型バーの縦板の厚さを入力して下さい。"
                                Case "DIM5"
                                    strConts = "I型バーの下側横板の厚さを入力して下さい。"
                                Case "DIM6"
                                    strConts = "I型バーの上側横板の厚さを入力して下さい。"
                                Case Else
                                    strConts = ""
                            End Select
                        Case "CHAN"
                            Select Case ColD
                                Case "DIM1"
                                    strConts = "溝型バーの幅を入力して下さい。"
                                Case "DIM2"
                                    strConts = "溝型バーの高さを入力して下さい。"
                                Case "DIM3"
                                    strConts = "溝型バーの縦板の厚を入力して下さい。"
                                Case "DIM4"
                                    strConts = "溝型バーの横板の厚さを入力して下さい。"
                                Case Else
                                    strConts = ""
                            End Select
                        Case "T"
                            Select Case ColD
                                Case "DIM1"
                                    strConts = "T型バーの幅を入力して下さい。"
                                Case "DIM2"
                                    strConts = "T型バーの高さを入力して下さい。"
                                Case "DIM3"
                                    strConts = "T型バーの横板の厚を入力して下さい。"
                                Case "DIM4"
                                    strConts = "T型バーの縦板の厚さを入力して下さい。"
                                Case Else
                                    strConts = ""
                            End Select
                        ' BOX gives one thickness per direction: DIM3 for the horizontal plates
                        ' and DIM4 for the vertical ones.
                        Case "BOX"
                            Select Case ColD
                                Case "DIM1"
                                    strConts = "ボックス型バーの幅を入力して下さい。"
                                Case "DIM2"
                                    strConts = "ボックス型バーの高さを入力して下さい。"
                                Case "DIM3"
                                    strConts = "ボックス型バーの横板の厚を入力して下さい。"
                                Case "DIM4"
                                    strConts = "ボックス型バーの縦板の厚さを入力して下さい。"
                                Case Else
                                    strConts = ""
                            End Select
                        ' BAR uses two dimensions, width then height, as TUBE uses two radii. So
                        ' DIM3 onward in a BAR row gets empty text.
                        Case "BAR"
                            Select Case ColD
                                Case "DIM1"
                                    strConts = "バーの幅さを入力して下さい。"
                                Case "DIM2"
                                    strConts = "バーの高さを入力して下さい。"
                                Case Else
                                    strConts = ""
                            End Select
                        ' CROSS and H both derive an overall width from DIM1 and DIM2. The factor
                        ' of two applies to DIM1 in CROSS but to DIM2 in H, so the two branches
                        ' must not be merged.
                        Case "CROSS"
                            Select Case ColD
                                Case "DIM1"
                                    ' The overall width is DIM1×2+DIM2. For example, DIM1 = 30 and
                                    ' DIM2 = 10 give 30×2+10 = 70.
                                    strConts = "クロス型バーの横板の幅(DIM1×2＋DIM2が全体の横幅)を入力して下さい。"
                                Case "DIM2"
                                    strConts = "クロス型バーの縦板の幅を入力して下さい。"
                                Case "DIM3"
                                    strConts = "クロス型バーの高さを入力して下さい。"
                                Case "DIM4"
                                    strConts = "クロス型バーの横板の厚さを入力して下さい。"
                                Case Else
                                    strConts = ""
                            End Select
                        Case "H"
                            Select Case ColD
                                Case "DIM1"
                                    ' The overall width is DIM1+DIM2×2. For example, DIM1 = 40 and
                                    ' DIM2 = 5 give 40+5×2 = 50.
                                    strConts = "H型バーの幅(DIM1＋DIM2×2が全体の横幅)さを入力して下さい。"
                                Case "DIM2"
                                    strConts = "H型バーの縦板の厚さを入力して下さい。"
                                Case "DIM3"
                                    strConts = "H型バーの高さを入力して下さい。"
                                Case "DIM4"
                                    strConts = "H型バーの横板の厚さを入力して下さい。"
                                Case Else
                                    strConts = ""
                            End Select
                        ' T1's order differs from T. Height is DIM1, and DIM2 is the horizontal
                        ' plate width rather than a full width, with DIM3 and DIM4 as the two
                        ' thicknesses.
                        Case "T1"
                            Select Case ColD
                                Case "DIM1"
                                    strConts = "T型(横)バーの高さを入力して下さい。"
                                Case "DIM2"
                                    ' The overall width is DIM2+DIM3. For example, DIM2 = 60 and
                                    ' DIM3 = 8 give 68.
                                    strConts = "T型(横)バーの横板の幅(DIM2＋DIM3が全体の幅)を入力して下さい。"
                                Case "DIM3"
                                    strConts = "T型(横)バーの縦板の厚を入力して下さい。"
                                Case "DIM4"
                                    strConts = "T型(横)バーの横板の厚さを入力して下さい。"
                                Case Else
                                    strConts = ""
                            End Select
                        Case "I1"
                            Select Case ColD
                                Case "DIM1"
                                    ' The overall width is DIM1+DIM2. For example, DIM1 = 45 and
                                    ' DIM2 = 6 give 51. CHAN1 and Z use the same sum.
                                    strConts = "溝型(形式2)バーの横板の幅(DIM1＋DIM2が全体の幅)を入力して下さい。"
                                Case "DIM2"
                                    strConts = "溝型(形式2)バーの縦板の厚を入力して下さい。"
                                Case "DIM3"
                                    ' The flange thickness is (DIM4−DIM3)/2. For example, DIM4 =
                                    ' 100 and DIM3 = 80 give (100−80)/2 = 10. CHAN1 and Z state
                                    ' the same rule.
                                    strConts = "溝型(形式2)バーの縦板の高さ([DIM4-DIM3]/2が横板の厚さ)を入力して下さい。"
                                Case "DIM4"
                                    strConts = "溝型(形式2)バーの高さを入力して下さい。"
                                Case Else
                                    strConts = ""
                            End Select
                        Case "CHAN1"
                            Select Case ColD
                                Case "DIM1"
                                    strConts = "I型(形式2)バーの横板の幅(DIM1＋DIM2が全体の幅)を入力して下さい。"
                                Case "DIM2"
                                    strConts = "I型(形式2)バーの縦板の厚を入力して下さい。"
                                Case "DIM3"
                                    strConts = "I型(形式2)バーの横板の高さ([DIM4-DIM3]/2が横板の厚さ)を入力して下さい。"
                                Case "DIM4"
                                    strConts = "I型(形式2)バーの高さを入力して下さい。"
                                Case Else
                                    strConts = ""
                            End Select
                        Case "Z"
                            Select Case ColD
                                Case "DIM1"
                                    strConts = "Z型バーの横板の幅(DIM1＋DIM2が全体の幅)を入力して下さい。"
                                Case "DIM2"
                                    strConts = "Z型バーの縦板の厚を入力して下さい。"
                                Case "DIM3"
                                    strConts = "Z型バーの横板の高さ([DIM4-DIM3]/2が横板の厚さ)を入力して下さい。"
                                Case "DIM4"
                                    strConts = "Z型バーの高さを入力して下さい。"
                                Case Else
                                    strConts = ""
                            End Select
                        ' CHAN2 orders its dimensions differently from CHAN. DIM1 and DIM2 are
                        ' plate thicknesses and DIM4 is the horizontal plate width, so the help
                        ' for a given DIMn differs between the two shapes.
                        Case "CHAN2"
                            Select Case ColD
                                Case "DIM1"
                                    strConts = "溝型(横)バーの縦板の厚さを入力して下さい。"
                                Case "DIM2"
                                    strConts = "溝型(横)バーの横板の厚を入力して下さい。"
                                Case "DIM3"
                                    strConts = "溝型(横)バーの縦板の高さを入力して下さい。"
                                Case "DIM4"
                                    strConts = "溝型(横)バーの横板の幅を入力して下さい。"
                                Case Else
                                    strConts = ""
                            End Select
                        ' T2 keeps the same positions as T: horizontal plate width in DIM1, web
                        ' height in DIM2, then the horizontal and vertical thicknesses in DIM3 and
                        ' DIM4. Only the shape name in its messages differs.
                        Case "T2"
                            Select Case ColD
                                Case "DIM1"
                                    strConts = "T型(逆)バーの横板の幅を入力して下さい。"
                                Case "DIM2"
                                    strConts = "T型(逆)バーの縦板の高さを入力して下さい。"
                                Case "DIM3"
                                    strConts = "T型(逆)バーの横板の厚を入力して下さい。"
                                Case "DIM4"
                                    strConts = "T型(逆)バーの縦板の厚さを入力して下さい。"
                                Case Else
                                    strConts = ""
                            End Select
                        ' BOX1 is one of the two six-dimension shapes. DIM1 and DIM2 are the
                        ' horizontal plate width and vertical plate height, and DIM3 to DIM6 are
                        ' the upper, lower, right and left wall thicknesses, in that order.
                        Case "BOX1"
                            Select Case ColD
                                Case "DIM1"
                                    strConts = "ボックス型(形式2)バーの横板の幅を入力して下さい。"
                                Case "DIM2"
                                    strConts = "ボックス型(形式2)バーの縦板の高さを入力して下さい。"
                                Case "DIM3"
                                    strConts = "ボックス型(形式2)バーの上横板の厚を入力して下さい。"
                                Case "DIM4"
                                    strConts = "ボックス型(形式2)バーの下横板の厚を入力して下さい。"
                                Case "DIM5"
                                    strConts = "ボックス型(形式2)バーの右縦板の厚さを入力して下さい。"
                                Case "DIM6"
                                    strConts = "ボックス型(形式2)バーの左縦板の厚さを入力して下さい。"
                                Case Else
                                    strConts = ""
                            End Select
                        ' HEXA is the only shape here with exactly three dimensions: taper width,
                        ' overall width and height. So DIM4 in a HEXA row returns empty text.
                        Case "HEXA"
                            Select Case ColD
                                Case "DIM1"
                                    strConts = "６角形バーの横のテーパー幅を入力して下さい。"
                                Case "DIM2"
                                    strConts = "６角形バーの横幅を入力して下さい。"
                                Case "DIM3"
                                    strConts = "６角形バーの縦幅を入力して下さい。"
                                Case Else
                                    strConts = ""
                            End Select
                        ' HAT and HAT1 differ in both count and order. HAT starts with height and
                        ' has four dimensions, while HAT1 starts with width and adds a bottom
                        ' plate thickness as DIM5.
                        Case "HAT"
                            Select Case ColD
                                Case "DIM1"
                                    strConts = "HAT型バーの高さを入力して下さい。"
                                Case "DIM2"
                                    strConts = "HAT型バーの縦板の幅を入力して下さい。"
                                Case "DIM3"
                                    strConts = "HAT型バーのトップ横板の幅を入力して下さい。"
                                Case "DIM4"
                                    strConts = "HAT型バーの横板つば部の幅を入力して下さい。"
                                Case Else
                                    strConts = ""
                            End Select
                        Case "HAT1"
                            Select Case ColD
                                Case "DIM1"
                                    strConts = "HAT型(形式2)バーの幅を入力して下さい。"
                                Case "DIM2"
                                    strConts = "HAT型(形式2)バーの高さを入力して下さい。"
                                Case "DIM3"
                                    strConts = "HAT型(形式2)バーのトップ横板の幅を入力して下さい。"
                                Case "DIM4"
                                    strConts = "HAT型(形式2)バーの縦板の厚さを入力して下さい。"
                                Case "DIM5"
                                    strConts = "HAT型(形式2)バーのボトム横板の厚さを入力して下さい。"
                                Case Else
                                    strConts = ""
                            End Select
                        ' An empty shape cell, or any value not listed above such as one with
                        ' stray spaces, lands here. A new shape offered in the TYPE column shows
                        ' no help for its DIM columns until a Case is added for it.
                        Case Else
                            strConts = ""
                    End Select
            End Select
        End With

        ' Every branch assigns strConts, so the result is never Nothing. An empty string means
        ' there is no help text for that cell.
        Return strConts
    End Function

End Module
