Partial Module Module2

    ' The glyph table that roading compares each 110-column block against. A glyph is drawn on a
    ' 5x5 grid: "#" is ink, "." is background, and each cell is 22 columns wide, so a glyph is 5
    ' rows of 110 columns joined top to bottom with no separator.
    Private Function Glyph(ParamArray rows() As String) As String
        ' The block is built row by row with row 0 first, so for five 5-cell rows it is 550
        ' characters long, and row r sits at offsets r*110+1 to r*110+110, which is how Draw
        ' slices it back out with Mid. For example, "#...#" becomes 22 "#", then 66 ".", then 22
        ' "#".
        Dim block As String = ""
        For Each row As String In rows
            For Each cell As Char In row
                ' StrDup repeats the cell 22 times. A row with more or fewer than 5 cells changes
                ' the block length and shifts every later row against the fixed 110-column slices
                ' in Draw.
                block += StrDup(22, cell)
            Next
        Next
        Return block
    End Function

    ''' <summary>
    ''' The fields a through z are the letters. Draw lists them in this order inside an array and
    ''' indexes that array by each character's position in
    ''' "ABCDEFGHIJKLMNOPQRSTUVWXYZ0123456789@,.;#", so reordering these names changes which
    ''' character a glyph draws.
    ''' </summary>
    Private a As String = Glyph(".###.", "#...#", "#####", "#...#", "#...#")
    Private b As String = Glyph("####.", "#...#", "####.", "#...#", "####.")
    Private c As String = Glyph(".####", "#....", "#....", "#....", ".####")
    Private d As String = Glyph("####.", "#...#", "#...#", "#...#", "####.")
    Private e As String = Glyph("#####", "#....", "####.", "#....", "#####")
    Private f As String = Glyph("#####", "#....", "####.", "#....", "#....")
    Private g As String = Glyph(".####", "#....", "#..##", "#...#", ".####")
    Private h As String = Glyph("#...#", "#...#", "#####", "#...#", "#...#")
    Private i As String = Glyph("#####", "..#..", "..#..", "..#..", "#####")
    Private j As String = Glyph("..###", "...#.", "...#.", "#..#.", ".##..")
    Private k As String = Glyph("#...#", "#..#.", "###..", "#..#.", "#...#")
    Private l As String = Glyph("#....", "#....", "#....", "#....", "#####")
    Private m As String = Glyph("#...#", "##.##", "#.#.#", "#...#", "#...#")
    Private n As String = Glyph("#...#", "##..#", "#.#.#", "#..##", "#...#")
    ''' <summary>
    ''' o and n0 share their top and bottom rows. They differ only in the middle three rows, where
    ''' n0 has its diagonal stroke.
    ''' </summary>
    Private o As String = Glyph(".###.", "#...#", "#...#", "#...#", ".###.")
    Private p As String = Glyph("####.", "#...#", "####.", "#....", "#....")
    Private q As String = Glyph(".###.", "#...#", "#.#.#", "#..#.", ".##.#")
    Private r As String = Glyph("####.", "#...#", "####.", "#..#.", "#...#")
    Private s As String = Glyph(".####", "#....", ".###.", "....#", "####.")
    Private t As String = Glyph("#####", "..#..", "..#..", "..#..", "..#..")
    Private u As String = Glyph("#...#", "#...#", "#...#", "#...#", ".###.")
    Private v As String = Glyph("#...#", "#...#", "#...#", ".#.#.", "..#..")
    Private w As String = Glyph("#...#", "#...#", "#.#.#", "##.##", "#...#")
    Private x As String = Glyph("#...#", ".#.#.", "..#..", ".#.#.", "#...#")
    Private y As String = Glyph("#...#", ".#.#.", "..#..", "..#..", "..#..")
    Private z As String = Glyph("#####", "...#.", "..#..", ".#...", "#####")
    ''' <summary>
    ''' n0 through n9 follow the letters in Draw's array and stand for the digits 0 to 9.
    ''' </summary>
    Private n0 As String = Glyph(".###.", "#..##", "#.#.#", "##..#", ".###.")
    Private n1 As String = Glyph("..#..", ".##..", "..#..", "..#..", ".###.")
    Private n2 As String = Glyph(".###.", "#...#", "..##.", ".#...", "#####")
    Private n3 As String = Glyph("####.", "....#", ".###.", "....#", "####.")
    Private n4 As String = Glyph("#..#.", "#..#.", "#####", "...#.", "...#.")
    Private n5 As String = Glyph("#####", "#....", "####.", "....#", "####.")
    Private n6 As String = Glyph(".###.", "#....", "####.", "#...#", ".###.")
    Private n7 As String = Glyph("#####", "....#", "...#.", "..#..", "..#..")
    Private n8 As String = Glyph(".###.", "#...#", ".###.", "#...#", ".###.")
    Private n9 As String = Glyph(".###.", "#...#", ".####", "....#", ".###.")
    ''' <summary>
    ''' na, nc, nd, ns and sh come last in Draw's array, so they draw "@", ",", ".", ";" and "#"
    ''' respectively.
    ''' </summary>
    Private na As String = Glyph(".###.", "#.###", "#.#.#", "#..##", ".###.")
    Private nc As String = Glyph(".....", ".....", ".....", "..#..", ".#...")
    Private nd As String = Glyph(".....", ".....", ".....", ".....", "..#..")
    Private ns As String = Glyph(".....", "..#..", ".....", "..#..", ".#...")
    Private sh As String = Glyph(".#.#.", "#####", ".#.#.", "#####", ".#.#.")
End Module
