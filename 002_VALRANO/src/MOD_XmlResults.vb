''' <summary>
''' Builds a calculation report as a list of row markup strings and moves those rows to and from an
''' XML document. Text passes through escaping and is wrapped as text, subscript or exponent
''' elements. These are grouped into runs and fractions, which the equation builders assemble into
''' "symbol = expression [= numbers] = value unit" through one shared row routine. Each instance
''' keeps its own ordered row list, which grows only by appending. The shared writer copies those
''' rows out verbatim, and the reader rebuilds reports from the child elements it finds.
''' </summary>
Module MOD_XmlResults

    ''' <summary>
    ''' The calculation-report builder. Each Add_* call appends one row of an equation to MyRow, in the
    ''' report's row markup: &lt;row&gt; holds runs &lt;c&gt; of text &lt;x v=''/&gt;, subscripts &lt;s v=''/&gt;
    ''' and exponents &lt;e v=''/&gt;, and fractions &lt;f v='0'&gt;&lt;n&gt;numerator&lt;/n&gt;&lt;d&gt;denominator&lt;/d&gt;&lt;/f&gt;.
    ''' A symbol is a text with its subscript and exponent; an equation row reads
    ''' "symbol = expression [= numbers] = value unit". Return_* give an expression as markup, for
    ''' Add_GenericEquations.
    ''' </summary>
    Public Class MyXML_Result
        ''' <summary>
        ''' Each entry is one complete row element, kept in report order; the writer emits it
        ''' unchanged, so every entry must already be well-formed markup.
        ''' </summary>
        Public MyRow As New List(Of String)

        ''' <summary>
        ''' Ampersand is replaced first, so the entities added by the later replacements are not
        ''' escaped a second time; "a&lt;b" becomes "a&amp;amp;lt;b" only if the order were
        ''' reversed, here it gives "a&amp;lt;b". Values go into single-quoted attributes, so the
        ''' apostrophe is escaped and the double quote is left as is.
        ''' </summary>
        Private Shared Function Esc(ByVal T As Object) As String
            Dim S As String = CStr(If(T, ""))
            Return S.Replace("&", "&amp;").Replace("'", "&apos;").Replace("<", "&lt;").Replace(">", "&gt;")
        End Function
        ''' <summary>
        ''' Empty or Nothing text yields no element at all, so optional parts of an equation simply
        ''' vanish instead of leaving empty text elements.
        ''' </summary>
        Private Shared Function X(ByVal T As Object) As String
            If CStr(If(T, "")) = "" Then Return ""
            Return "<x v='" & Esc(T) & "'/>"
        End Function
        ''' <summary>A symbol: its text, then its subscript and exponent where they are given.</summary>
        Private Shared Function Sym(ByVal T As Object, Optional ByVal Subs As Object = "", Optional ByVal Exps As Object = "") As String
            ' Subscript and exponent always follow the text in that order, each dropped when
            ' empty; Sym("", "", "2") therefore gives a lone exponent, which is how powers are
            ' attached after a closing parenthesis or a fraction.
            Sym = X(T)
            If CStr(If(Subs, "")) <> "" Then Sym &= "<s v='" & Esc(Subs) & "'/>"
            If CStr(If(Exps, "")) <> "" Then Sym &= "<e v='" & Esc(Exps) & "'/>"
        End Function
        ''' <summary>
        ''' A run with nothing inside is dropped, so C(X("")) and C(Sym("")) both give an empty
        ''' string.
        ''' </summary>
        Private Shared Function C(ByVal Inner As String) As String
            If Inner = "" Then Return ""
            Return "<c>" & Inner & "</c>"
        End Function
        ''' <summary>
        ''' Numerator and denominator are inserted as given, unescaped; callers pass markup built by
        ''' X or Sym, never raw text.
        ''' </summary>
        Private Shared Function Frac(ByVal Num As String, ByVal Den As String) As String
            Return "<f v='0'><n>" & Num & "</n><d>" & Den & "</d></f>"
        End Function
        ''' <summary>
        ''' Value and unit are joined with no space between them, so the unit text carries its own
        ''' leading space: value 12.5 with unit " kN" gives " = 12.5 kN", escaped as one text
        ''' element.
        ''' </summary>
        Private Shared Function Result(ByVal Value As Object, ByVal Unit As Object) As String
            Return C(X(" = " & CStr(Value) & CStr(If(Unit, ""))))
        End Function
        ''' <summary>Numbers put in for the symbols: numerator factors over denominator factors, factors of 1 left out.</summary>
        Private Shared Function Numbers(ByVal Nums() As Object, ByVal nNum As Integer) As String
            Dim N As String = "", D As String = ""
            For i As Integer = 0 To Nums.Length - 1
                Dim V As String = CStr(Nums(i))
                ' A factor is skipped only if it reads as 1 and is numeric as a whole: "1" and
                ' "1.00" are dropped, but "1 m" is kept because IsNumeric rejects it although Val
                ' gives 1.
                If Val(V) = 1 And (V.Trim = "1" Or V.Trim = "1.0" Or IsNumeric(V)) Then Continue For
                If i < nNum Then
                    N &= If(N = "", "", " · ") & V
                Else
                    D &= If(D = "", "", " · ") & V
                End If
            Next
            ' When every factor was 1, or no numbers were given, the row shows no substitution
            ' step at all.
            If N = "" And D = "" Then Return ""
            ' Only denominator factors remain, so the numerator is shown as 1: {"1", "4"} with
            ' nNum 1 gives " = " then 1 over 4.
            If N = "" Then N = "1"
            ' With no denominator left the numbers stay on one line: {"2.5", "1"} gives " = 2.5"
            ' with no fraction.
            If D = "" Then Return C(X(" = " & N))
            Return C(X(" = ")) & Frac(X(N), X(D))
        End Function
        ''' <summary>
        ''' The single place rows are added; an empty Inner still adds an empty row element.
        ''' </summary>
        Private Sub AddRow(ByVal Inner As String)
            MyRow.Add("<row>" & Inner & "</row>")
        End Sub

        Public Sub Add_SimpleText(ByVal T As String)
            AddRow(C(X(T)))
        End Sub
        ''' <summary>
        ''' Symbol straight to its result, with no expression between.
        ''' </summary>
        Public Sub Add_SimpleEqual(ByVal N As String, ByVal S As String, ByVal Value As Object, ByVal Unit As String)
            AddRow(C(Sym(N, S)) & Result(Value, Unit))
        End Sub
        ''' <summary>
        ''' Symbol and its equals sign share one run; Expr and Subst must already be finished runs
        ''' or fractions, since they are placed between that run and the result unchanged.
        ''' </summary>
        Private Sub AddTwo(ByVal N As String, ByVal S As String, ByVal Expr As String, ByVal Value As Object, ByVal Unit As String, Optional ByVal Subst As String = "")
            AddRow(C(Sym(N, S) & X(" = ")) & Expr & Subst & Result(Value, Unit))
        End Sub
        Public Sub Add_TwoParameterMultiply(ByVal N As String, ByVal S As String, ByVal A As String, ByVal AS1 As String, ByVal B As String, ByVal BS As String, ByVal Value As Object, ByVal Unit As String, Optional ByVal ValA As Object = Nothing, Optional ByVal ValB As Object = Nothing)
            Dim Subst As String = ""
            ' Only ValA decides whether the substituted-numbers run appears; ValB is written
            ' beside it whenever ValA is given.
            If ValA IsNot Nothing Then Subst = C(X(" = " & CStr(ValA) & " · " & CStr(ValB)))
            AddTwo(N, S, C(Sym(A, AS1) & X(" · ") & Sym(B, BS)), Value, Unit, Subst)
        End Sub
        Public Sub Add_ThreeParameterMultiply(ByVal N As String, ByVal S As String, ByVal A As String, ByVal AS1 As String, ByVal B As String, ByVal BS As String, ByVal D As String, ByVal DS As String, ByVal P1 As Object, ByVal P2 As Object, Optional ByVal P3 As Object = Nothing, Optional ByVal P4 As Object = Nothing, Optional ByVal P5 As Object = Nothing)
            ' Ten arguments: the three symbols, then value and unit. Thirteen: the three symbols, the
            ' three numbers put in for them, then value and unit.
            If P4 Is Nothing Then
                ' With ten arguments P1 is the value and P2 the unit, and P3 is not used; an
                ' explicit Nothing for P4 also takes this branch.
                AddTwo(N, S, C(Sym(A, AS1) & X(" · ") & Sym(B, BS) & X(" · ") & Sym(D, DS)), P1, P2)
            Else
                ' Thirteen arguments: P1 to P3 are the numbers shown after the symbols, P4 the
                ' value and P5 the unit.
                AddTwo(N, S, C(Sym(A, AS1) & X(" · ") & Sym(B, BS) & X(" · ") & Sym(D, DS)), P4, P5, C(X(" = " & CStr(P1) & " · " & CStr(P2) & " · " & CStr(P3))))
            End If
        End Sub
        Public Sub Add_TwoParameterFraction(ByVal N As String, ByVal S As String, ByVal A As String, ByVal AS1 As String, ByVal B As String, ByVal BS As String, ByVal Value As Object, ByVal Unit As String)
            AddTwo(N, S, Frac(Sym(A, AS1), Sym(B, BS)), Value, Unit)
        End Sub
        Public Function Return_TwoParameterFraction(ByVal Pre As String, ByVal A As String, ByVal AS1 As String, ByVal B As String, ByVal BS As String) As String
            ' An empty Pre adds no run, leaving only the fraction.
            Return C(X(Pre)) & Frac(Sym(A, AS1), Sym(B, BS))
        End Function
        Public Sub Add_TwoParameterFractionExtended(ByVal N As String, ByVal S As String, ByVal A As String, ByVal AS1 As String, ByVal AE As String, ByVal B As String, ByVal BS As String, ByVal BE As String, ByVal Value As Object, ByVal Unit As String, ParamArray Nums() As Object)
            AddTwo(N, S, Frac(Sym(A, AS1, AE), Sym(B, BS, BE)), Value, Unit, Numbers(Nums, Nums.Length \ 2))
        End Sub
        Public Function Return_TwoParameterFractionExtended(ByVal A As String, ByVal AS1 As String, ByVal AE As String, ByVal B As String, ByVal BS As String, ByVal BE As String) As String
            Return Frac(Sym(A, AS1, AE), Sym(B, BS, BE))
        End Function
        Public Sub Add_TwoParameterFractionExtendedWithRoot(ByVal N As String, ByVal S As String, ByVal A As String, ByVal AS1 As String, ByVal AE As String, ByVal B As String, ByVal BS As String, ByVal BE As String, ByVal Value As Object, ByVal Unit As String, ByVal Root As Object, ParamArray Nums() As Object)
            ' The denominator stands under a root of the given order.
            Dim Den As String = X(If(Val(Root) = 2, "√(", CStr(Root) & "√(")) & Sym(B, BS, BE) & X(")")
            AddTwo(N, S, Frac(Sym(A, AS1, AE), Den), Value, Unit, Numbers(Nums, Nums.Length \ 2))
        End Sub
        Public Sub Add_TwoParameterFractionMergeOneParameter(ByVal N As String, ByVal S As String, ByVal A As String, ByVal AS1 As String, ByVal B As String, ByVal BS As String, ByVal Op As String, ByVal D As String, ByVal DS As String, ByVal Value As Object, ByVal Unit As String)
            ' Op is padded with one space on each side, so "+" shows as " + " after the fraction.
            AddTwo(N, S, Frac(Sym(A, AS1), Sym(B, BS)) & C(X(" " & Op & " ") & Sym(D, DS)), Value, Unit)
        End Sub
        Public Sub Add_TwoParameterAdd(ByVal N As String, ByVal S As String, ByVal A As String, ByVal AS1 As String, ByVal B As String, ByVal BS As String, ByVal Value As Object, ByVal Unit As String)
            AddTwo(N, S, C(Sym(A, AS1) & X(" + ") & Sym(B, BS)), Value, Unit)
        End Sub
        Public Sub Add_TwoParameterSubtract(ByVal N As String, ByVal S As String, ByVal A As String, ByVal AS1 As String, ByVal B As String, ByVal BS As String, ByVal Value As Object, ByVal Unit As String)
            AddTwo(N, S, C(Sym(A, AS1) & X(" - ") & Sym(B, BS)), Value, Unit)
        End Sub
        Public Sub Add_TwoParameterMaxComma(ByVal N As String, ByVal S As String, ByVal A As String, ByVal AS1 As String, ByVal B As String, ByVal BS As String, ByVal Value As Object, ByVal Unit As String)
            AddTwo(N, S, C(X("max(") & Sym(A, AS1) & X(", ") & Sym(B, BS) & X(")")), Value, Unit)
        End Sub
        Public Sub Add_TwoParameterMinComma(ByVal N As String, ByVal S As String, ByVal A As String, ByVal AS1 As String, ByVal B As String, ByVal BS As String, ByVal Value As Object, ByVal Unit As String)
            AddTwo(N, S, C(X("min(") & Sym(A, AS1) & X(", ") & Sym(B, BS) & X(")")), Value, Unit)
        End Sub
        Public Sub Add_TwoParameterLastParenthesesPower(ByVal N As String, ByVal S As String, ByVal A As String, ByVal AS1 As String, ByVal B As String, ByVal BS As String, ByVal Power As String, ByVal Value As Object, ByVal Unit As String)
            ' The space before the parenthesis shows a·(b) as "a (b)", and Power becomes an
            ' exponent on the closing parenthesis.
            AddTwo(N, S, C(Sym(A, AS1) & X(" (") & Sym(B, BS) & X(")") & Sym("", "", Power)), Value, Unit)
        End Sub
        ''' <summary>Symbol, operator, open text, symbol, operator, symbol, close text: p1 op1 ( p2 op2 p3 ).</summary>
        Public Sub Add_ThreeParameterMerge(ByVal N As String, ByVal S As String, ByVal A As String, ByVal AS1 As String, ByVal AE As String, ByVal Op1 As String, ByVal Open As String, ByVal B As String, ByVal BS As String, ByVal BE As String, ByVal Op2 As String, ByVal D As String, ByVal DS As String, ByVal DE As String, ByVal Close As String, ByVal Value As Object, ByVal Unit As String)
            ' Op1, Open, Op2 and Close are written exactly as given, with no added spaces, unlike
            ' the other builders; the caller supplies any spacing.
            AddTwo(N, S, C(Sym(A, AS1, AE) & X(Op1) & X(Open) & Sym(B, BS, BE) & X(Op2) & Sym(D, DS, DE) & X(Close)), Value, Unit)
        End Sub
        ''' <summary>Open text, a symbol, an operator, then the fraction of two symbols, then close text.</summary>
        Public Function Return_OneParameterMergeTwoParameterFraction(ByVal Open As String, ByVal A As String, ByVal AS1 As String, ByVal Op As String, ByVal B As String, ByVal BS As String, ByVal D As String, ByVal DS As String, ByVal Close As String) As String
            ' The fraction sits between two runs; an empty Open with no symbol and operator, or an
            ' empty Close, leaves that run out.
            Return C(X(Open) & Sym(A, AS1) & X(" " & Op & " ")) & Frac(Sym(B, BS), Sym(D, DS)) & C(X(Close))
        End Function
        Public Sub Add_OneParameterMergeTwoParameterFraction(ByVal N As String, ByVal S As String, ByVal A As String, ByVal AS1 As String, ByVal Op As String, ByVal B As String, ByVal BS As String, ByVal D As String, ByVal DS As String, ByVal Value As Object, ByVal Unit As String)
            ' Open and Close are empty, so the closing run disappears and the row ends with the
            ' fraction before the result.
            AddTwo(N, S, Return_OneParameterMergeTwoParameterFraction("", A, AS1, Op, B, BS, D, DS, ""), Value, Unit)
        End Sub
        Public Function Return_OneParameter(ByVal A As String, ByVal AS1 As String, ByVal AE As String) As String
            ' One symbol as a run, for assembling the Parts of Add_GenericEquations.
            Return C(Sym(A, AS1, AE))
        End Function
        ''' <summary>(a·b)/d: two symbols over one.</summary>
        Public Sub Add_FractionTwoByOne(ByVal N As String, ByVal S As String, ByVal A As String, ByVal AS1 As String, ByVal AE As String, ByVal B As String, ByVal BS As String, ByVal BE As String, ByVal D As String, ByVal DS As String, ByVal DE As String, ByVal Value As Object, ByVal Unit As String)
            ' The two numerator symbols are separated only by a space, showing the product as
            ' juxtaposition.
            AddTwo(N, S, Frac(Sym(A, AS1, AE) & X(" ") & Sym(B, BS, BE), Sym(D, DS, DE)), Value, Unit)
        End Sub
        Public Sub Add_FractionTwoByOneExtended(ByVal N As String, ByVal S As String, ByVal A As String, ByVal AS1 As String, ByVal AE As String, ByVal B As String, ByVal BS As String, ByVal BE As String, ByVal D As String, ByVal DS As String, ByVal DE As String, ByVal Value As Object, ByVal Unit As String, ParamArray Nums() As Object)
            AddTwo(N, S, Frac(Sym(A, AS1, AE) & X(" ") & Sym(B, BS, BE), Sym(D, DS, DE)), Value, Unit, Numbers(Nums, Nums.Length \ 2))
        End Sub
        ''' <summary>a/(b·d): one symbol over two.</summary>
        Public Sub Add_FractionOneByTwo(ByVal N As String, ByVal S As String, ByVal A As String, ByVal AS1 As String, ByVal AE As String, ByVal B As String, ByVal BS As String, ByVal BE As String, ByVal D As String, ByVal DS As String, ByVal DE As String, ByVal Value As Object, ByVal Unit As String)
            AddTwo(N, S, Frac(Sym(A, AS1, AE), Sym(B, BS, BE) & X(" ") & Sym(D, DS, DE)), Value, Unit)
        End Sub
        Public Sub Add_FractionOneByTwoExtended(ByVal N As String, ByVal S As String, ByVal A As String, ByVal AS1 As String, ByVal AE As String, ByVal B As String, ByVal BS As String, ByVal BE As String, ByVal D As String, ByVal DS As String, ByVal DE As String, ByVal Value As Object, ByVal Unit As String, ParamArray Nums() As Object)
            AddTwo(N, S, Frac(Sym(A, AS1, AE), Sym(B, BS, BE) & X(" ") & Sym(D, DS, DE)), Value, Unit, Numbers(Nums, Nums.Length \ 2))
        End Sub
        ''' <summary>(a·b)/(d·g): two symbols over two; Op joins an optional trailing term.</summary>
        Public Sub Add_FractionTwoByTwo(ByVal N As String, ByVal S As String, ByVal A As String, ByVal AS1 As String, ByVal AE As String, ByVal B As String, ByVal BS As String, ByVal BE As String, ByVal D As String, ByVal DS As String, ByVal DE As String, ByVal G As String, ByVal GS As String, ByVal GE As String, ByVal Value As Object, ByVal Unit As String, Optional ByVal Tail As String = "", Optional ByVal Op As String = "")
            ' Tail is appended to Unit, so it appears after the value in the result run, not in
            ' the expression. An empty Op still yields a two-space text between the denominator
            ' symbols.
            AddTwo(N, S, Frac(Sym(A, AS1, AE) & X(" ") & Sym(B, BS, BE), Sym(D, DS, DE) & X(" " & Op & " ") & Sym(G, GS, GE)), Value, Unit & Tail)
        End Sub
        ''' <summary>Numerator text over denominator text, each with a subscript and an exponent.</summary>
        Public Function Return_FractionSimple(ByVal A As String, ByVal AS1 As String, ByVal AE As String, ByVal AP As String, ByVal A2 As String, ByVal A2S As String, ByVal A2E As String, ByVal B As String, ByVal BS As String, ByVal BE As String, ByVal Power As String) As String
            ' AP is free text between the two numerator symbols; Power is an exponent in its own
            ' run after the whole fraction.
            Return Frac(Sym(A, AS1, AE) & X(AP) & Sym(A2, A2S, A2E), Sym(B, BS, BE)) & C(Sym("", "", Power))
        End Function
        Public Sub Add_FractionSimple(ByVal N As String, ByVal S As String, ByVal A As String, ByVal AS1 As String, ByVal AE As String, ByVal AP As String, ByVal A2 As String, ByVal B As String, ByVal BS As String, ByVal BE As String, ByVal Power As String, ByVal Value As Object, ByVal Unit As String)
            ' Unlike the Return_ form, the second numerator part is plain text with no subscript
            ' or exponent.
            AddTwo(N, S, Frac(Sym(A, AS1, AE) & X(AP) & X(A2), Sym(B, BS, BE)) & C(Sym("", "", Power)), Value, Unit)
        End Sub
        Public Sub Add_FractionGeneric(ByVal N As String, ByVal S As String, ByVal NumPre() As String, ByVal Num() As String, ByVal NumSub() As String, ByVal NumSup() As String, ByVal DenPre() As String, ByVal Den() As String, ByVal DenSub() As String, ByVal DenSup() As String, ByVal Value As Object, ByVal Unit As String)
            Dim Nm As String = "", Dn As String = ""
            ' Num sets the term count; NumPre, NumSub and NumSup are read at the same indexes and
            ' must be at least as long, extra entries are ignored. Num {"M", "k"} with NumPre {"",
            ' " · "} gives "M · k".
            For i As Integer = 0 To Num.GetUpperBound(0)
                Nm &= X(NumPre(i)) & Sym(Num(i), NumSub(i), NumSup(i))
            Next
            ' The denominator arrays follow the same rule, with Den setting the count.
            For i As Integer = 0 To Den.GetUpperBound(0)
                Dn &= X(DenPre(i)) & Sym(Den(i), DenSub(i), DenSup(i))
            Next
            AddTwo(N, S, Frac(Nm, Dn), Value, Unit)
        End Sub
        ''' <summary>Terms side by side: SR(i) before, then Aeq(i) with subscript AR(i) and exponent Seq(i).</summary>
        Public Sub Add_MergeGeneric(ByVal N As String, ByVal S As String, ByVal SR() As String, ByVal Aeq() As String, ByVal AR() As String, ByVal Seq() As String, ByVal Value As Object, ByVal Unit As String)
            Dim T As String = ""
            ' Aeq sets the count; SR, AR and Seq are read at the same indexes and must be at least
            ' as long.
            For i As Integer = 0 To Aeq.GetUpperBound(0)
                T &= X(SR(i)) & Sym(Aeq(i), AR(i), Seq(i))
            Next
            AddTwo(N, S, C(T), Value, Unit)
        End Sub
        Public Sub Add_GenericEquations(ByVal N As String, ByVal S As String, ByVal Parts() As String, ByVal Value As Object, ByVal Unit As String)
            ' Parts are joined unescaped, so each must already be markup, as the Return_*
            ' functions give; plain text would go in raw.
            AddTwo(N, S, String.Join("", Parts), Value, Unit)
        End Sub
        ''' <summary>d = ±√(a² - b/c)-like terms: a symbol, an operator, a parenthesis with a symbol, a power, an operator and a fraction under an exponent.</summary>
        Public Sub Add_ParameterParenthesesParamMergeParameterFractionExponent(ByVal N As String, ByVal S As String, ByVal A As String, ByVal AS1 As String, ByVal Op1 As String, ByVal B As String, ByVal BS As String, ByVal BE As String, ByVal Op2 As String, ByVal D As String, ByVal DS As String, ByVal DE As String, ByVal G As String, ByVal GS As String, ByVal Exponent As String, ByVal Value As Object, ByVal Unit As String)
            AddTwo(N, S, C(Sym(A, AS1) & X(" " & Op1 & " (") & Sym(B, BS, BE) & X(" " & Op2 & " ")) & Frac(Sym(D, DS, DE), Sym(G, GS)) & C(X(")") & Sym("", "", Exponent)), Value, Unit)
        End Sub
        ''' <summary>
        ''' A table: a caption row, then one row a table line, cells side by side. Cells are
        ''' (column, row), as the program's Generate*Table routines fill them.
        ''' </summary>
        Public Sub Add_Table(ByVal Cells(,) As String, ByVal Caption As String)
            ' The caption row is added even when there are no cells.
            Add_SimpleText(Caption)
            If Cells Is Nothing Then Exit Sub
            ' The second index runs over table lines and the first over columns, so Cells(c, r) is
            ' column c of line r.
            For r As Integer = 0 To Cells.GetUpperBound(1)
                Dim T As String = ""
                For c1 As Integer = 0 To Cells.GetUpperBound(0)
                    ' Every cell after the first is prefixed with " | " inside its own text
                    ' element; cells "a" and "b" give "a | b". An empty first cell adds nothing,
                    ' while an empty later cell still shows the separator.
                    T &= X(If(c1 = 0, "", " | ") & Cells(c1, r))
                Next
                AddRow(C(T))
            Next
        End Sub

        ''' <summary>Writes the reports Items as element Name holding one ItemName element each, with the report's rows inside.</summary>
        Public Shared Sub WriteXMLArray(ByRef wn As Xml.XmlWriter, ByVal Items As IEnumerable(Of MyXML_Result), ByVal ItemName As String, ByVal Name As String)
            ' With no reports not even the outer element is written.
            If Items Is Nothing Then Exit Sub
            wn.WriteStartElement(Name)
            For Each R As MyXML_Result In Items
                wn.WriteStartElement(ItemName)
                ' A Nothing report still gets an empty item element, keeping the item count and
                ' order.
                If R IsNot Nothing Then
                    For Each Row As String In R.MyRow
                        ' Rows are written as raw markup without checks, so they must be the
                        ' well-formed row strings Add_* produced or ReadXMLArray read.
                        wn.WriteRaw(Row)
                    Next
                End If
                wn.WriteEndElement()
            Next
            wn.WriteEndElement()
        End Sub

        ''' <summary>Reads reports written by WriteXMLArray: one report per element of Nodes, its child elements as rows.</summary>
        Public Shared Sub ReadXMLArray(ByVal Nodes As Xml.XmlNodeList, ByRef Items() As MyXML_Result)
            Dim L As New List(Of MyXML_Result)
            For Each N As Xml.XmlNode In Nodes
                ' Only element nodes count, so whitespace or comments between items create no
                ' reports; an empty item element becomes an empty report, which is how a Nothing
                ' report reads back.
                If N.NodeType <> Xml.XmlNodeType.Element Then Continue For
                Dim R As New MyXML_Result
                For Each Row As Xml.XmlNode In N.ChildNodes
                    ' Each child element's OuterXml is stored whole, giving back the same row
                    ' strings the writer emitted.
                    If Row.NodeType = Xml.XmlNodeType.Element Then R.MyRow.Add(Row.OuterXml)
                Next
                L.Add(R)
            Next
            ' Items is replaced by a new array; a list with no elements gives a zero-length array,
            ' not Nothing.
            Items = L.ToArray
        End Sub

    End Class

End Module
