' Provides two composite-slab checks. A standalone routine computes a longitudinal shear
' resistance from m and k factors, works out its utilisation and appends a text report. The nested
' EC_slab_PIM class takes slab, deck, reinforcement, stud and load-segment data through write-only
' properties. Reading its default indexed property runs two stages in a fixed order:
' run_Partial_Interaction_Method cuts the span into elements, spreads each load segment over an
' effective width and gets a plastic moment resistance per element from calcMplRd and its helpers.
' run_Beam_Analysis then passes the element loads to a beam analysis class and turns the design
' moments into utilisation factors, with both stages filling one shared pim_results_type value.
Namespace lorvaraEurocodeLibrary
''' <summary>
''' Holds the m-k check as a method and the partial interaction class nested inside; the outer class
''' keeps no fields of its own, so its method depends only on its arguments.
''' </summary>
Public Class EC_slab_member_check

    ''' <summary>
    ''' Returns its results through the ByRef arguments V_lRd and UF and appends a report to strix.
    ''' No input is checked: a zero slab_width, shear_span or gamma_VS gives Double infinities or
    ''' NaN rather than an exception.
    ''' </summary>
    Public Sub LongitudinalShearResistance_mk_method(ByVal V_Ed As Double, _
                                                     ByVal slab_width As Double, _
                                                     ByVal dist_centroind_extreme_fibre As Double, _
                                                     ByVal gamma_VS As Double, _
                                                     ByVal sect_area_nominal As Double, _
                                                     ByVal shear_span As Double, _
                                                     ByVal m_fact As Double, _
                                                     ByVal k_fact As Double, _
                                                     ByRef V_lRd As Double, _
                                                     ByRef UF As Double, _
                                                     ByRef strix As String)

        Dim m As Double = m_fact
        Dim k As Double = k_fact
        Dim Ap As Double = sect_area_nominal
        Dim Ls As Double = shear_span
        Dim dp As Double = dist_centroind_extreme_fibre
        Dim bp As Double = slab_width
        ' The resistance is the section term bp*dp/gamma_VS times the bracket (m*Ap/(bp*Ls) + k).
        ' Example: bp=1, dp=0.1, gamma_VS=1.25, m=100, Ap=0.001, Ls=1, k=0.1 gives a bracket of
        ' 0.1+0.1=0.2 and a factor of 0.08, so V_lRd=0.016; with V_Ed=0.008 that makes UF=0.5.
        V_lRd = bp * dp / gamma_VS * (m * Ap / (bp * Ls) + k)
        UF = V_Ed / V_lRd


        ' The report is added to whatever text strix already holds, so a caller can gather several
        ' checks into one string; a Nothing strix concatenates as an empty string.
        strix = strix + "***  Longitudinal shear resistance" & vbLf
        strix = strix + "m factor              =" & CStr(m) & vbLf
        strix = strix + "k factor              =" & CStr(k) & vbLf
        strix = strix + "Ap                    =" & CStr(Ap) & vbLf
        strix = strix + "Ls                    =" & CStr(Ls) & vbLf
        strix = strix + "dp                    =" & CStr(dp) & vbLf
        strix = strix + "V_lRd                 = " & CStr(V_lRd) & vbLf
        strix = strix + "UF                    = " & CStr(UF) & vbLf

    End Sub

#Region "Main Class: EC_slab_PIM"
    ''' <summary>
    ''' Takes all its inputs through write-only properties and exposes no other public state, so the
    ''' only way to get results out is the default indexed property, which reruns the full
    ''' calculation on each read.
    ''' </summary>
    Public Class EC_slab_PIM

#Region "Data Types"
        Public Enum pim_pttype
            ptStart
            ptRegular
            ptEnd
        End Enum
        ''' <summary>
        ''' Marks one break point along the span: its coordinate, a point kind and the load
        ''' intensity at that point.
        ''' </summary>
        Public Structure pim_seg_nodes
            Implements IComparable
            Public coord As Double
            Public type As pim_pttype
            Public load_value As Double
            Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo

                ' Orders points by coordinate alone, which is what lets ArrayList.Sort in
                ' run_Partial_Interaction_Method put all break points in span order; the cast
                ' throws if obj is not a pim_seg_nodes.
                Return Me.coord.CompareTo(CType(obj, pim_seg_nodes).coord)
            End Function
        End Structure
        Public Enum en_load_arrangement
            load_pattern_for_bending_moment
            load_pattern_for_shear
        End Enum
        Public Enum en_load_type
            none
            full_UDL
            line_load
        End Enum
        ''' <summary>
        ''' Describes one load segment. The first and last entries of pt bound it along the span,
        ''' and the load values of pt(0) and pt(1) set a linear variation across it. The load_type,
        ''' perpendicular, loading_width and WidthLimitSlabEdge fields choose the effective width
        ''' that the load is spread over.
        ''' </summary>
        Public Structure pim_point_indx
            Dim pt() As pim_seg_nodes
            Dim start_point_coord As pim_seg_nodes
            Dim end_point_coord As pim_seg_nodes
            Dim loading_width As Double
            Dim perpendicular As Boolean
            Dim load_type As en_load_type
            Dim WidthLimitSlabEdge As Double
        End Structure
        ''' <summary>
        ''' Filled by the two analysis stages. The ArrayLists stay Nothing until
        ''' run_Partial_Interaction_Method creates them, so run_Beam_Analysis can only follow it.
        ''' UF_max_indx holds an ID value, not a list position.
        ''' </summary>
        Public Structure pim_results_type
            Dim ID As ArrayList
            Dim bem_for_moment_and_longShear As ArrayList
            Dim bev_for_vertical_shear As ArrayList
            Dim element_centroid_from_origin As ArrayList
            Dim element_length As ArrayList
            Dim element_load_moment As ArrayList
            Dim element_load_shear As ArrayList
            Dim M_plRd As ArrayList 'kNm
            Dim M_des As ArrayList 'kNm
            Dim V_des As ArrayList 'kNm
            Dim deflection As ArrayList
            Dim UF_pim As ArrayList 'kNm
            Dim UF_max As Double 'kNm
            Dim UF_max_indx As Integer
            Dim results_shear_diagram_area As Double
            Dim xpl As ArrayList
            Dim z As ArrayList
            Dim Ncf As ArrayList
        End Structure
#End Region

#Region " Data Members"
        ''' <summary>
        ''' Every entry must have a pt array with at least one point before results are read,
        ''' because the meshing code reads pt.Length and pt(0) on each segment.
        ''' </summary>
        Private m_load_segment() As pim_point_indx
        Private m_hc As Double
        Private m_hf As Double
        Private m_hp As Double
        Private m_slab_span As Double
        Private m_Ap As Double
        Private m_fypd As Double
        Private m_Abar As Double
        Private m_fybar As Double
        Private m_tau_uRd As Double
        Private m_fcd As Double
        Private m_ep As Double
        Private m_e As Double
        Private m_Ape As Double
        Private m_Mpa As Double
        Private m_BS1 As Double
        Private m_BS2 As Double
        Private m_num_stud As Integer
        Private m_num_stud_per_meter As Double
        Private m_dia_stud As Double
        Private m_dist_toEnd_stud As Double
        Private m_sheet_thickness As Double
        Private m_youngMod As Double
        Private m_Imajor As Double
#End Region

#Region " Properties"
        ''' <summary>
        ''' Stores the caller's array reference, so later changes to that array's elements are seen
        ''' by the next analysis run.
        ''' </summary>
        Public WriteOnly Property LoadSegments() As pim_point_indx()
            Set(ByVal m_loadSegment() As pim_point_indx)
                m_load_segment = m_loadSegment

            End Set
        End Property
        Public WriteOnly Property depth_of_finishes() As Double
            Set(ByVal hf As Double)
                m_hf = hf
            End Set
        End Property
        Public WriteOnly Property depth_of_concrete_above_ribs() As Double
            Set(ByVal hc As Double)
                m_hc = hc

            End Set
        End Property
        Public WriteOnly Property depth_of_deck() As Double
            Set(ByVal hp As Double)
                m_hp = hp

            End Set
        End Property
        Public WriteOnly Property slab_span() As Double
            Set(ByVal Ls As Double)
                m_slab_span = Ls
            End Set
        End Property
        Public WriteOnly Property Ap_profile_gross_area() As Double
            Set(ByVal Ap As Double)
                m_Ap = Ap
            End Set
        End Property
        Public WriteOnly Property fypd() As Double
            Set(ByVal fypd_ As Double)
                m_fypd = fypd_
            End Set
        End Property
        Public WriteOnly Property Abar_bar_reinf_area() As Double
            Set(ByVal abar As Double)
                m_Abar = abar
            End Set
        End Property
        Public WriteOnly Property fybar() As Double
            Set(ByVal fybar_ As Double)
                m_fybar = fybar_
            End Set
        End Property
        Public WriteOnly Property tau_uRd() As Double
            Set(ByVal tau_urd_ As Double)
                m_tau_uRd = tau_urd_
            End Set
        End Property
        Public WriteOnly Property fcd() As Double
            Set(ByVal fcd_ As Double)
                m_fcd = fcd_
            End Set
        End Property
        Public WriteOnly Property deck_PNA_dist_from_bottom_of_deck() As Double
            Set(ByVal ep As Double)
                m_ep = ep

            End Set
        End Property
        Public WriteOnly Property deck_ENA_dist_from_bottom_of_deck() As Double
            Set(ByVal e As Double)
                m_e = e

            End Set
        End Property
        Public WriteOnly Property Ape_effective_area_of_steel_sect() As Double
            Set(ByVal Ape As Double)
                m_Ape = Ape

            End Set
        End Property
        Public WriteOnly Property Mpa_design_plastic_resist_moment_eff_sect() As Double
            Set(ByVal v As Double)
                m_Mpa = v
            End Set
        End Property
        Public WriteOnly Property Slab_Width_limit_Side1() As Double
            Set(ByVal bs1 As Double)
                m_BS1 = bs1
            End Set
        End Property
        Public WriteOnly Property Slab_Width_limit_Side2() As Double
            Set(ByVal bs2 As Double)
                m_BS2 = bs2
            End Set
        End Property
        Public WriteOnly Property num_of_studs() As Integer
            Set(ByVal nstud As Integer)
                m_num_stud = nstud

            End Set
        End Property
        Public WriteOnly Property num_of_studs_per_meter() As Double
            Set(ByVal num_of_studs_per_meter_ As Double)
                m_num_stud_per_meter = num_of_studs_per_meter_

            End Set
        End Property
        Public WriteOnly Property dia_of_studs() As Double
            Set(ByVal dia_stud As Double)
                m_dia_stud = dia_stud

            End Set
        End Property
        Public WriteOnly Property dist_of_studs_from_end_of_sheeting() As Double
            Set(ByVal distSheetEnd As Double)
                m_dist_toEnd_stud = distSheetEnd

            End Set
        End Property
        Public WriteOnly Property sheet_thickness() As Double
            Set(ByVal sheet_thickness_ As Double)
                m_sheet_thickness = sheet_thickness_
            End Set
        End Property
        Public WriteOnly Property youngMod() As Double
            Set(ByVal E As Double)
                m_youngMod = E
            End Set
        End Property
        Public WriteOnly Property Imajor() As Double
            Set(ByVal I As Double)
                m_Imajor = I
            End Set
        End Property
        ''' <summary>
        ''' Builds a new results value on each read, runs the meshing and resistance stage and then
        ''' the beam analysis stage on it, and returns it. The order matters because the second
        ''' stage reads the element lists and adds to the UF_pim list that the first stage creates.
        ''' </summary>
        Default Public ReadOnly Property lorvara_Partial_Interaction_Method(ByVal method As pelnoRo.lorvaraEurocodeTypes.slab.types.en_longShearMeth) As pim_results_type
            Get
                Dim results As pim_results_type
                run_Partial_Interaction_Method(method, results)
                run_Beam_Analysis(results)
                Return results
            End Get
        End Property
#End Region

#Region " Methods"
        Public Sub New()
            ' Leaves one segment whose pt array is Nothing, so LoadSegments must be assigned
            ' before the default property is read.
            ReDim m_load_segment(0)
        End Sub
        ''' <summary>
        ''' Runs two beam analyses over the same element centroids. The first uses the moment loads
        ''' and gives design moments, deflections and the shear diagram area. The second uses the
        ''' shear loads and gives design shears. It then fills UF_pim and picks the largest
        ''' utilisation.
        ''' </summary>
        Private Sub run_Beam_Analysis(ByRef m_results As pim_results_type)

            Dim dim_Beam_Analysis As New pelnoRo.lorvaraEurocodeSupportCalcs.lorvara_cls_Beam_Analyse_PL
            Dim L As Double = m_slab_span
            'Load bending moment results for user defined loading arrangemet
            Dim n_coords_bem As ArrayList = m_results.element_centroid_from_origin
            Dim ymod As Double = m_youngMod
            Dim I As Double = m_Imajor
            Dim n_forces_bm As ArrayList = m_results.element_load_moment
            dim_Beam_Analysis.span = L
            dim_Beam_Analysis.node_coordinates = n_coords_bem
            dim_Beam_Analysis.Imajor = I
            dim_Beam_Analysis.YoungMod = ymod
            dim_Beam_Analysis.node_forces = n_forces_bm
            ' The first instance is kept only for the moment, deflection and shear-area results. A
            ' second instance is built below for the shear loads, so the two load sets never share
            ' an analysis object.
            dim_Beam_Analysis.runBeamAnalysis()
            Dim M_bem As ArrayList = dim_Beam_Analysis.results_M
            Dim defl_bem As ArrayList = dim_Beam_Analysis.results_deflection
            m_results.M_des = M_bem
            m_results.deflection = defl_bem
            Dim area_shear_diag As Double = dim_Beam_Analysis.results_shear_diagram_area
            'Load vertical shear results for user defined loading arrangement
            Dim n_coords_bev As ArrayList = m_results.element_centroid_from_origin
            Dim n_forces_bv As ArrayList = m_results.element_load_shear
            Dim dim_Beam_Analysis_V As New pelnoRo.lorvaraEurocodeSupportCalcs.lorvara_cls_Beam_Analyse_PL
            dim_Beam_Analysis_V.span = L
            dim_Beam_Analysis_V.node_coordinates = n_coords_bev
            dim_Beam_Analysis_V.Imajor = I
            dim_Beam_Analysis_V.YoungMod = ymod
            dim_Beam_Analysis_V.node_forces = n_forces_bv
            dim_Beam_Analysis_V.runBeamAnalysis()
            Dim V_bem As ArrayList = dim_Beam_Analysis_V.results_V

            m_results.V_des = V_bem
            m_results.results_shear_diagram_area = area_shear_diag
            ' Utilisation is the design moment over the element's plastic resistance. Entries
            ' whose resistance is zero, such as the two end nodes and any element not covered by a
            ' load segment, get 0 rather than a division by zero.
            For iter As Integer = 0 To m_results.M_des.Count - 1
                If CDbl(m_results.M_plRd(iter)) = 0.0 Then
                    Dim uf_temp As Double = 0.0
                    m_results.UF_pim.Add(uf_temp)
                Else
                    Dim uf_temp As Double = CDbl(m_results.M_des(iter)) / CDbl(m_results.M_plRd(iter))
                    m_results.UF_pim.Add(uf_temp)
                End If
            Next
            Dim n_max As Integer = m_results.element_centroid_from_origin.Count - 1
            'Calculate Utilisation Ratio and determine the strength check results
            Dim indx As Integer = -1
            ' Starting from negative infinity, the strict greater-than keeps the first entry of
            ' any tied maximum. If there are no entries, UF_max stays negative infinity and
            ' UF_max_indx stays -1.
            Dim uf_max As Double = Double.NegativeInfinity
            For iter As Integer = 0 To n_max
                If m_results.UF_pim(iter) > uf_max Then
                    uf_max = m_results.UF_pim(iter)
                    ' Records the element's ID rather than the loop position; IDs run 0 for the
                    ' start node, then 1, 2, and so on for the elements, and last for the end
                    ' node.
                    indx = m_results.ID(iter)
                End If
            Next

            
            m_results.UF_max = uf_max
            m_results.UF_max_indx = indx

        End Sub
        ''' <summary>
        ''' Turns the load segments into a mesh of elements. Each element gets a centroid, length,
        ''' moment load, shear load and plastic moment resistance, and each list gets a zero-valued
        ''' node added at both ends of the span.
        ''' </summary>
        Private Sub run_Partial_Interaction_Method(ByVal method As pelnoRo.lorvaraEurocodeTypes.slab.types.en_longShearMeth, ByRef m_results As pim_results_type)

            Dim AllPts As New ArrayList
            Dim number_of_loads As Integer = 0
            ' Every node of every segment becomes a break point, so element boundaries fall on
            ' load changes.
            For i As Integer = 0 To m_load_segment.Length - 1
                For k As Integer = 0 To m_load_segment(i).pt.Length - 1

                    AllPts.Add(m_load_segment(i).pt(k))
                    number_of_loads = number_of_loads + 1
                Next
            Next

            ' Both supports and midspan are always added as break points, so no element straddles
            ' midspan. The width rule and calcNc both fold coordinates about L/2.
            Dim beamPts As New pim_point_indx
            ReDim beamPts.pt(2)
            beamPts.pt(0).coord = 0
            beamPts.pt(1).coord = m_slab_span / 2
            beamPts.pt(2).coord = m_slab_span
            AllPts.Add(beamPts.pt(0))
            AllPts.Add(beamPts.pt(1))
            AllPts.Add(beamPts.pt(2))
            AllPts.Sort()
            ' After a removal the index still advances, so each check compares against the point
            ' that moved into the removed slot's neighbour. Runs of three or more equal
            ' coordinates can therefore leave a repeat.
            Dim iter As Integer = 1
            While iter <= AllPts.Count - 1
                If CType(AllPts(iter), pim_seg_nodes).coord = CType(AllPts(iter - 1), pim_seg_nodes).coord Then
                    AllPts.RemoveAt(iter)
                End If
                iter = iter + 1
            End While
            Dim ST_CONT_intervals As New ArrayList
            Dim mindist As Double = 0.05
            Dim nlen_divisions As Double = 10
            ' Each segment proposes a target element length of one tenth of its extent. Example:
            ' segments spanning 2.0 and 0.5 propose 0.2 and 0.05.
            For iter = 0 To m_load_segment.Length - 1
                ST_CONT_intervals.Add((m_load_segment(iter).pt(m_load_segment(iter).pt.Length - 1).coord - m_load_segment(iter).pt(0).coord) / nlen_divisions)
            Next
            ' After sorting, the smallest proposal comes first. This loop steps past zero-length
            ' segments to the smallest nonzero length. If every segment has zero extent, the index
            ' runs past the list and throws.
            ST_CONT_intervals.Sort()
            Dim start_index As Integer = 0
            Dim element_length_temp As Double = ST_CONT_intervals(0)
            While element_length_temp = 0
                start_index = start_index + 1
                element_length_temp = ST_CONT_intervals(start_index)
            End While
            Dim x As Double = 0
            Dim x_pre As Double = 0


            ' Fresh lists are created on every run so that results from an earlier read are never
            ' mixed in.
            m_results.bem_for_moment_and_longShear = New ArrayList
            m_results.bev_for_vertical_shear = New ArrayList
            m_results.element_centroid_from_origin = New ArrayList
            m_results.element_length = New ArrayList
            m_results.element_load_moment = New ArrayList
            m_results.element_load_shear = New ArrayList
            m_results.M_plRd = New ArrayList
            m_results.M_des = New ArrayList
            m_results.V_des = New ArrayList
            m_results.UF_pim = New ArrayList
            m_results.xpl = New ArrayList
            m_results.z = New ArrayList
            m_results.Ncf = New ArrayList
            m_results.ID = New ArrayList

            Dim temp_val As Double = 0.0
            Dim temp_val1 As Integer = 0
            ' Index 0 of every list is a zero-load, zero-resistance node at the left support. It
            ' gives the beam analysis a node at coordinate 0, and it gets ID 0.
            m_results.M_plRd.Add(temp_val)
            m_results.element_length.Add(temp_val)
            m_results.element_centroid_from_origin.Add(temp_val)
            m_results.element_load_moment.Add(temp_val)
            m_results.element_load_shear.Add(temp_val)
            m_results.bem_for_moment_and_longShear.Add(temp_val)
            m_results.bev_for_vertical_shear.Add(temp_val)
            m_results.xpl.Add(temp_val)
            m_results.z.Add(temp_val)
            m_results.Ncf.Add(temp_val)
            m_results.ID.Add(temp_val1)
            Dim countItem As Integer = 0
            For i As Integer = 1 To AllPts.Count - 1

                Dim seg_length As Double = CType(AllPts(i), pim_seg_nodes).coord - CType(AllPts(i - 1), pim_seg_nodes).coord
                ' Each interval between break points is cut into a whole number of equal elements,
                ' stretched to fill it exactly. Example: interval 0.25 with element length 0.1
                ' gives Int(2.5)=2 elements of 0.125; a shorter interval is one element. A repeated
                ' break point that the pass above left in gives a zero interval and no element.
                Dim seg_Element_Number As Integer = CInt(Int(seg_length / element_length_temp))
                If seg_Element_Number = 0 And seg_length > 0 Then seg_Element_Number = 1
                seg_length = seg_length / seg_Element_Number
                For iter_num_el As Integer = 1 To seg_Element_Number
                    ' Increment by a full element length
                    x = x_pre + iter_num_el * seg_length
                    ' For the first element in current segment, x is in the middle of the element
                    ' Other Elements are counted from left to right
                    Dim point_load_at_center_element As Double = 0
                    Dim tau_average_at_center_element As Double = 0
                    ' x is the right end of the current element and x_pre the end of the previous
                    ' interval, so the centroid lies half an element inside. Example: x_pre=1.0,
                    ' element 0.125, second element gives x=1.25 and xc=1.1875.
                    Dim xc As Double = x_pre + seg_length / 2
                    Dim bem As Double = 0
                    Dim bev As Double = 0
                    Dim xpl_ As Double = 0.0
                    Dim z_ As Double = 0.0
                    Dim Ncf_ As Double = 0.0
                    Dim M_plRd As Double = 0.0
                    'To determine the slab condition of Lx compared with band length L1
                    For j As Integer = 0 To m_load_segment.Length - 1
                        'To determine whether Lx is within the uniform load segment
                        xc = x_pre + seg_length / 2
                        If iter_num_el > 0 Then
                            xc = (x + (x - seg_length)) / 2
                        End If
                        ' Strict inequalities test the element centroid against the segment's end
                        ' coordinates. Since break points include every segment end, a centroid
                        ' lies wholly inside or wholly outside each segment.
                        If xc > m_load_segment(j).pt(0).coord And xc < m_load_segment(j).pt(m_load_segment(j).pt.Length - 1).coord Then
                            'For the first element in current segment, the uniform load P is averaged in using the load value across the whole element
                            If iter_num_el > 0 Then
                                ' Load values are scaled by element length, then interpolated
                                ' linearly at the element's start a and end b, measured from the
                                ' segment start. The two branches give the same straight line from
                                ' either end. Example: wx=2, wx1=4, l_seg=2, a=0.5, b=1 gives
                                ' w1=2.5, w2=3 and an average of 2.75.
                                Dim wx As Double = m_load_segment(j).pt(0).load_value * seg_length
                                Dim wx1 As Double = m_load_segment(j).pt(1).load_value * seg_length
                                Dim a As Double = x - seg_length - m_load_segment(j).pt(0).coord
                                Dim b As Double = x - m_load_segment(j).pt(0).coord
                                Dim l_seg As Double = m_load_segment(j).pt(1).coord - m_load_segment(j).pt(0).coord
                                Dim w1 As Double = 0.0
                                Dim w2 As Double = 0.0
                                If wx1 > wx Then
                                    w1 = (wx1 - wx) * a / l_seg
                                    w1 = w1 + wx
                                    w2 = (wx1 - wx) * b / l_seg
                                    w2 = w2 + wx
                                ElseIf wx > wx1 Then
                                    w1 = (wx - wx1) * (l_seg - a) / l_seg
                                    w1 = w1 + wx1
                                    w2 = (wx - wx1) * (l_seg - b) / l_seg
                                    w2 = w2 + wx1
                                Else
                                    w1 = wx
                                    w2 = wx1
                                End If
                                Dim w_aver As Double = (w1 + w2) / 2
                                'Now determine the action mechanism of load ww
                                'Check the loading type in User_Defined loading scenario: full_UDL, line_load
                                Dim bp As Double = 0
                                Dim bv As Double = 0
                                Dim bm1 As Double = 0
                                Dim L As Double = m_slab_span
                                Dim xc_sym As Double = xc

                                ' Full UDL and none use unit widths, so the averaged load passes
                                ' through unchanged. A line load spreads over bd plus twice the
                                ' depth above the ribs and finishes, then widens with distance
                                ' from the nearer support, up to the slab-edge limit.
                                Select Case m_load_segment(j).load_type
                                    Case en_load_type.full_UDL, en_load_type.none
                                        ' No transverese load scenario, full_UDL is approximated as a line load f(xc=0)
                                        bp = 1
                                        bv = 1
                                        bm1 = 1
                                    Case en_load_type.line_load
                                        Dim bd As Double = 0
                                        If m_load_segment(j).perpendicular Then
                                            bd = 1
                                        Else
                                            bd = m_load_segment(j).loading_width
                                        End If
                                        bp = bd + 2 * (m_hc + m_hf)

                                        ' Folding the centroid about midspan makes the widening
                                        ' depend on the distance to the nearer support, so it is
                                        ' symmetric along the span.
                                        If xc_sym > L / 2 Then
                                            xc_sym = L - xc_sym
                                        End If
                                        If m_load_segment(j).perpendicular Then
                                            bv = 1
                                            bm1 = 1
                                        Else
                                            ' Example: L=4, xc=3 folds to 1, so
                                            ' xc_sym*(1-xc_sym/L)=0.75. With loading_width 0.5, hc
                                            ' 0.1 and hf 0.05, bp=0.8, giving bv=2.3 and bm1=1.55,
                                            ' each capped by WidthLimitSlabEdge.
                                            bv = Math.Min(bp + 2 * xc_sym * (1 - xc_sym / L), m_load_segment(j).WidthLimitSlabEdge)
                                            bm1 = Math.Min(bp + xc_sym * (1 - xc_sym / L), m_load_segment(j).WidthLimitSlabEdge)
                                        End If
                                End Select

                                ' The moment load entry divides by bv and the shear load entry by
                                ' bm1. Loads from every segment that covers the centroid are
                                ' summed.
                                Dim P As Double = w_aver / bv
                                Dim Q As Double = w_aver / bm1
                                bem += P
                                bev += Q
                                'Calculate the plastic moment resistance along the beam length
                                Dim M_plRd_temp As Double = calcMplRd(method, 1, xc, xpl_, z_, Ncf_)
                                If M_plRd = 0 Then
                                    M_plRd = M_plRd_temp
                                Else
                                    M_plRd = Math.Min(M_plRd, M_plRd_temp)
                                End If
                            End If
                        End If
                    Next
                    ' Every list gets exactly one entry per element in the same order, so one
                    ' index addresses the same element across all of them. IDs count up from 1.
                    m_results.element_length.Add(seg_length)
                    m_results.element_centroid_from_origin.Add(xc)
                    m_results.element_load_moment.Add(bem)
                    m_results.element_load_shear.Add(bev)
                    m_results.bem_for_moment_and_longShear.Add(point_load_at_center_element)
                    m_results.bev_for_vertical_shear.Add(tau_average_at_center_element)
                    m_results.M_plRd.Add(M_plRd)
                    m_results.xpl.Add(xpl_)
                    m_results.z.Add(z_)
                    m_results.Ncf.Add(Ncf_)
                    m_results.ID.Add(countItem + 1)
                    z_ = 0.0
                    xpl_ = 0.0
                    Ncf_ = 0.0
                    countItem = countItem + 1
                Next
                x_pre = x
            Next
            ' Closes every list with a zero-valued node at the right support. Its centroid is the
            ' span length and its ID follows the last element's.
            m_results.M_plRd.Add(temp_val)
            m_results.element_length.Add(temp_val)
            m_results.element_centroid_from_origin.Add(m_slab_span)
            m_results.element_load_moment.Add(temp_val)
            m_results.element_load_shear.Add(temp_val)
            m_results.bem_for_moment_and_longShear.Add(temp_val)
            m_results.bev_for_vertical_shear.Add(temp_val)
            m_results.xpl.Add(temp_val)
            m_results.z.Add(temp_val)
            m_results.Ncf.Add(temp_val)
            m_results.ID.Add(countItem + 1)

        End Sub
        ''' <summary>
        ''' Returns the plastic moment resistance at Lx for width b, and passes the plastic depth
        ''' xpl, lever arm z and governing force Ncf back through ByRef. A partial interaction
        ''' branch applies only under the PartialInteraction method when the connection force Nc is
        ''' below the full-interaction force.
        ''' </summary>
        Private Function calcMplRd(ByVal method As pelnoRo.lorvaraEurocodeTypes.slab.types.en_longShearMeth, _
                                   ByVal b As Double, _
                                   ByVal Lx As Double, _
                                   ByRef xpl As Double, _
                                   ByRef z As Double, _
                                   ByRef Ncf As Double) As Double
            Dim Ape As Double = m_Ape
            Dim Abar As Double = m_Abar
            Dim fypd As Double = m_fypd
            Dim fybar As Double = m_fybar
            Dim fcd As Double = m_fcd

            'Ncf1 for the slab element
            Dim Ncf1 As Double = calcNcf1(Ape, Abar, fypd, fybar)
            Dim Ncf2 As Double = calcNcf2(fcd, m_hc, b)
            ' The full-interaction force is the smaller of the steel tension Ncf1 and the concrete
            ' compression above the ribs Ncf2.
            Ncf = System.Math.Min(Ncf1, Ncf2)
            'Ncf3 for the shear connection length between the critical section and the end of the slab
            Dim tau_uRd As Double = m_tau_uRd
            ' Infinity means any method other than PartialInteraction can never take the partial
            ' branch below.
            Dim Nc As Double = Double.PositiveInfinity
            If method = pelnoRo.lorvaraEurocodeTypes.slab.types.en_longShearMeth.PartialInteraction Then
                Nc = calcNc(tau_uRd, b, Lx, m_num_stud, m_dia_stud, m_dist_toEnd_stud, m_sheet_thickness, m_fypd)
            End If

            Dim ht As Double = m_hc + m_hp
            Dim ep As Double = m_ep
            Dim e As Double = m_e
            Dim Asp As Double = m_Ape * b
            Dim compresive_member_force As Double = 0
            Dim Mpa As Double = m_Mpa
            z = 0
            Dim M_pl_Rd_N1 As Double
            Dim hc As Double = m_hc
            Dim NA_position As String = ""
            ' Here Ncf is replaced by Nc. The lever arm moves from the deck's plastic axis ep
            ' toward its elastic axis e in proportion to Nc/Ncf1.
            If Nc < Ncf And method = pelnoRo.lorvaraEurocodeTypes.slab.types.en_longShearMeth.PartialInteraction Then
                Ncf = Nc
                Dim gamma As Double = 1.25
                ' Without bar reinforcement, the compression depth uses Nc unfactored instead of
                ' 1.25*Nc.
                If Abar = 0.0 Then gamma = 1.0
                xpl = gamma * Nc / (0.85 * fcd * b)
                z = ht - xpl / 2 - ep + (ep - e) * Nc / Ncf1
                ' The deck's own moment term is 1.25*Mpa*(1-Nc/Ncf1), capped at Mpa and floored at
                ' 0. Example: with Mpa=10, a ratio of 0.4 gives 7.5, and a ratio of 0.1 gives
                ' 11.25 capped to 10. The result is then scaled by b.
                compresive_member_force = System.Math.Max(0, System.Math.Min(1.25 * Mpa * (1 - Nc / Ncf1), Mpa) * b)

                M_pl_Rd_N1 = Nc * z + compresive_member_force 'Parallel deck
                NA_position = "partial"
            Else
                xpl = Ncf / (0.85 * fcd * b)
                ' When concrete governs, the compression block depth is taken as hc. Otherwise
                ' steel governs, including when the two forces are equal, and z uses the plastic
                ' depth from the elastic axis with no deck moment term.
                If Ncf1 > Ncf2 Then
                    z = ht - hc / 2 - ep + (ep - e) * Ncf / Ncf1
                    compresive_member_force = System.Math.Max(System.Math.Min(1.25 * Mpa * (1 - Ncf / Ncf1), Mpa), 0) 'Parallel deck

                    M_pl_Rd_N1 = Ncf * z + compresive_member_force
                    NA_position = "full interaction, N.A. trough deck"
                Else
                    'Ncf1 < Ncf2 and Ncf = Ncf1
                    z = ht - xpl / 2 - e
                    M_pl_Rd_N1 = Ncf * z
                    NA_position = "full interaction, N.A. above deck"
                End If

            End If
            ' Debug.Print calls are compiled only into DEBUG builds, so these traces add nothing
            ' to release runs.
            System.Diagnostics.Debug.Print("Ncf1  = " & Ncf1)
            System.Diagnostics.Debug.Print("Ncf2  = " & Ncf2)
            System.Diagnostics.Debug.Print("Mpa  = " & Mpa)
            System.Diagnostics.Debug.Print(NA_position)
            System.Diagnostics.Debug.Print("ht  = " & ht)
            System.Diagnostics.Debug.Print("e  = " & e)

            Return M_pl_Rd_N1
        End Function

        ''' <summary>
        ''' Tension capacity of the effective steel area plus bar reinforcement.
        ''' </summary>
        Private Function calcNcf1(ByVal Ap As Double, ByVal Abar As Double, ByVal fypd As Double, ByVal fybar As Double) As Double
            Return Ap * fypd + Abar * fybar
        End Function
        ''' <summary>
        ''' Compression capacity of a concrete depth hc over width b at 0.85*fcd.
        ''' </summary>
        Private Function calcNcf2(ByVal fcd As Double, ByVal hc As Double, ByVal b As Double) As Double
            Return 0.85 * fcd * hc * b
        End Function
        ''' <summary>
        ''' Connection force available between Lx and the nearer slab end, from shear bond plus stud
        ''' bearing. The stud count per metre and the bar values are read from fields, and a unit
        ''' width is used throughout.
        ''' </summary>
        Private Function calcNc(ByVal tauRd As Double, _
                                ByVal b As Double, _
                                ByVal Lx As Double, _
                                ByVal n As Integer, _
                                ByVal stud_dia As Double, _
                                ByVal stud_dist As Double, _
                                ByVal t As Double, _
                                ByVal fy As Double) As Double
            'distance Lx is effective length of all the shear connections between the critical section and end of the slab
            Dim hsc As Double = 1.1 * stud_dia
            Dim skd As Double = 0
            If hsc > 0 Then
                ' The stud factor grows with end distance relative to 1.1 times the stud diameter,
                ' capped at 6. It is zero when the diameter is not positive, which removes the
                ' stud term.
                skd = System.Math.Min(1 + stud_dist / hsc, 6)
            End If

            ' Lx is folded to the distance from the nearer support. Nc is then the smaller of
            ' twice the bond-plus-stud force and that force plus the bar force. Example: bond 100,
            ' studs 50, no bars gives min(300,150)=150.
            Dim l_effect_length As Double = Lx
            If Lx > m_slab_span / 2 Then
                l_effect_length = m_slab_span - Lx
            End If
            'Nc in between critical locations or critical location eitehr side
            Dim Nc As Double = System.Math.Min(2 * (tauRd * 1 * l_effect_length + m_num_stud_per_meter * skd * hsc * t * fy), tauRd * 1.0 * l_effect_length + m_num_stud_per_meter * skd * hsc * t * fy + m_Abar * m_fybar)
            Return Nc
        End Function


#End Region
    End Class
#End Region

End Class
End Namespace
