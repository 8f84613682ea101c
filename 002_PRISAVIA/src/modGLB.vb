Imports pelnoro
Imports PRISAVIA.ec_NS_concrete
Module modGLB


    '''''''''''Element state constants
    Public Const EleStdState As Short = 0
    Public Const EleEleting As Short = -1
    Public Const EleToBeDeleted As Short = -2

    '''''''''''
    Public Const conferNotAv As Single = -414243
    Public Const stringNotAv As String = "**"


    '''''''''''Eurocode Constants
    Public Const gamc As Single = 1.4
    Public Const gams As Single = 1.15

    '''''''''''Tolerance on Dowel-Action  as a result
    Public Const EC2_DowelAction_Tol As Single = 0.000001

    Public Structure ForcesAndResistances
        Public xi() As Double ' Depth of the top of the section (mm)
        Public Mi() As Double ' Bending moment (kN.m)
        Public Vi() As Double ' Shear force (kN/m)
        Public defii() As Double ' Total deflection (mm)
        Public defAi() As Double ' Deflection in Stage A  (mm)
        Public defDi() As Double ' Deflection in Stage D  (mm)
        Public Sub Initialize()
            ' ReDim allocates fresh zeroed arrays of nPoints + 1 entries (0 To nPoints) and
            ' discards earlier values, so set nPoints first. For example, nPoints = 40 gives 41
            ' points per array.
            ReDim xi(0 To nPoints), Mi(0 To nPoints), Vi(0 To nPoints), defii(0 To nPoints), defAi(0 To nPoints), defDi(0 To nPoints)
            ' These resets act on the shared rslt_intermediate results, not on this structure, so
            ' initializing any instance clears them for every caller.
            rslt_intermediate.EC_NS_slab_Longitudinal_shear.P_pbRd = 0
            rslt_intermediate.EC_NS_slab_Punch_shear.nu_Rdc = 0
            rslt_intermediate.EC_NS_slab_Punch_shear.nu_Rdmax = 0
            rslt_intermediate.EC_NS_slab_Punch_shear.ShearA_conc = 0
            rslt_intermediate.EC_NS_slab_Punch_shear.ShearA_control = 0
            rslt_intermediate.EC_NS_slab_Shear_resist_Cross_section.bw = 0
            rslt_intermediate.EC_NS_slab_Shear_resist_Cross_section.C_Rdc = 0
            rslt_intermediate.EC_NS_slab_Shear_resist_Cross_section.dp_mm = 0
            rslt_intermediate.EC_NS_slab_Shear_resist_Cross_section.k = 0
            rslt_intermediate.EC_NS_slab_Shear_resist_Cross_section.nu_min = 0
            rslt_intermediate.EC_NS_slab_Shear_resist_Cross_section.rho_l = 0
        End Sub
    End Structure

    Public InitFlag As Boolean = True           'flag to indicate when to initialize error handling messaging

    Public FireDataCount As Long ' Number of deflection data points 
    Public AEIDataCount As Long ' Number of deflection data points 
    Public DataCount As Long ' Number of deflection data points 
    Public ALLOWFORCOMPREIN As Boolean '     True if compression reinforcement can yield 
    Public AllowForPeakTR0 As Short '     Specifies if the user chooses to ignore peak strength  ... 
    ' - see Modification of tensile strength of concrete, according to Likitlersuang)    
    Friend Type_of_4PB_loading As Short

    Public FireCalcPoints As Short
    Public FireCalcRPoints As Short
    Public AEICalcPoints As Short
    Public CalcPoints As Short
    Public AEICalcRPoints As Short
    Public CalcRPoints As Short

    Public Mult_Phi As Single '     Multiplies the 1000 scale factor of curv
    Public rholimit(0 To 2, 0 To 3) As Single
    Public xd(0 To 2, 0 To 3, 0 To 2) As Single
    Public mff(0 To 2, 0 To 3, 0 To 2) As Single
    Public mlimit(0 To 2, 0 To 3) As Single

    Public rw_pos(0 To 1) As Single
    Public Strain_Center_Section As Single '     Strain, at Defn = 0, as reference for numerical integration 
    Public Strain_DC_SecCent As Single '     Concrete DC Strain, at Defn = 0, as reference for numerical integration 
    Public Defln(0 To 50) As Single

    Public DMom(0 To 800) As Single
    Public Ln(0 To 50) As Single
    Public Mod_DForce(0 To 800) As Single
    Public Mod_DMom(0 To 800) As Single
    Public Mod_Mom(0 To 800) As Single
    Public LA(0 To 800) As Single

    Structure FireData
        Public Rotation() As Single
        Public Moment() As Single
        Public eavv() As Single
        Public curv() As Single
        Public Force() As Single
        Public ADefl() As Single
        Public mom() As Single
        Public Adj_mom() As Single
        Public xi() As Single  ' Depth of the top of the point (mm)
        Public Ri() As Single ' The distance between the Ri and Ro (for circular) (mm)
        Public Mi() As Single ' Bending moment (kN.m)
        Public di() As Single  ' Depth of the point from centre (mm)
        Public FBond() As Single
        Public Sub initialize()
            ' Adj_mom always gets at least 51 entries (0 To 50). For example, FireDataCount = 10
            ' gives Adj_mom 51 entries and the other arrays 11.
            ReDim Rotation(0 To FireDataCount), Moment(0 To FireDataCount), eavv(0 To FireDataCount), curv(0 To FireDataCount), Force(0 To FireDataCount), ADefl(0 To FireDataCount), mom(0 To FireDataCount), Adj_mom(0 To Math.Max(FireDataCount, 50))
            ' Ri is sized by FireCalcRPoints and the other per-point arrays by FireCalcPoints.
            ' Both counts must be set before this call.
            ReDim xi(0 To FireCalcPoints), Ri(0 To FireCalcRPoints), Mi(0 To FireCalcPoints), di(0 To FireCalcPoints), FBond(0 To FireDataCount)
        End Sub
    End Structure

    ''' <summary>
    ''' The array fields stay Nothing until Initialize or initialize is called on these shared
    ''' instances.
    ''' </summary>
    Public rslt_NS_FireData As FireData
    Public rslt_NS_data As ForcesAndResistances

    ''''' Loading input
    Structure loadings
        '     Loading data
        Public ALR(,) As Single '     Reference loading 
        Public ALRc() As String
        Public ALRflg() As Boolean '     True if ALR(i) is input as a range.
        Public all(,) As Single '     Loading per unit area (kPa) (i,j) i-element no., j-cell no. 
        Public ALLc() As String
        Public ALLflg() As Boolean '     True if ALL(i) is input as a range.
        Public ALRt() As String 'Text for each reference loading stage
        Public ALLt() As String 'Text for each loading stage (ie. ALL) 
        'NOTE: ALLt(0) is the description of the loading which if the user selectes no LOADING from menu then code will set automatically Top and self weigth loadings
        Public Sub Initialize()
            ' Sizes are fixed at 21 loading stages by 13 cells whatever the point count. Indexing
            ' past 20 or 12 throws.
            ReDim ALR(0 To 20, 0 To 12), ALRc(0 To 20), ALRflg(0 To 20), all(0 To 20, 0 To 12), ALLc(0 To 20), ALLflg(0 To 20), ALRt(0 To 20), ALLt(0 To 20)
        End Sub
    End Structure


    Public rw_dow_rad As Single '     Dowel radius
    Public B_Vert_shear_on_dowels As Single '     Width of concrete under dowel

    Public strix As String = String.Empty ' Holds the punch-shear type of Punching_shear calculation for strings in EC2_Flowchart.vb etc.    
End Module
