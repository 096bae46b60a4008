/*
 * Holds the names of the subbasin, land-use, impervious, elevation and soil inputs together with a
 * units code and a grid size. All are set once by the constructor and exposed only through
 * read-only properties.
 */
namespace LSPCGIS
{
    public class clsProject
    {
        private string mSubbasinLayer, mLanduseGrid, mImperviousGrid, mSoilLayer, mElevationGrid;

        private int mUnits; 
        private double mGridSize;
        /// <summary>
        /// The string arguments are positional and all of one type, so order matters: land use,
        /// impervious, then elevation before the soil layer. Nothing is validated, so nulls or a
        /// zero grid size are stored as given.
        /// </summary>
        public clsProject(string _basin, string _landuse, string _impervious, string _elev, string _soillayer, 
                          int _units,  double _gridsize)
        {
            mSubbasinLayer = _basin;
            mElevationGrid = _elev;
            mLanduseGrid = _landuse;
            mImperviousGrid = _impervious;
            mSoilLayer = _soillayer;
            mUnits = _units;
            mGridSize = _gridsize;

        }

        public string SubbasinLayer
        {
            get
            {
                return mSubbasinLayer;
            }
        }

        public string LanduseGrid
        {
            get
            {
                return mLanduseGrid;
            }
        }

        public string ImperviousGrid
        {
            get
            {
                return mImperviousGrid;
            }
        }

        public string ElevationGrid
        {
            get
            {
                return mElevationGrid;
            }
        }

        public string SoilLayer
        {
            get
            {
                return mSoilLayer;
            }
        }

        
        /// <summary>
        /// Returns the integer exactly as supplied; this class attaches no meaning to it.
        /// </summary>
        public int Units
        {
            get
            {
                return mUnits;
            }
        }


        /// <summary>
        /// Stored unchecked, so any caller that divides by it must handle zero itself.
        /// </summary>
        public double GridSize
        {
            get
            {
                return mGridSize;
            }
        }
    }
}
