/*
 * Integer codes for entity kinds, shapes, placements and materials, each group in its own nested
 * static class with its own numbering, so one number means different things in different groups: 1
 * is NODE in ConnectionReference, MIDDLE in positioning and PIPE in beam. The values are const, so
 * C# copies them into each caller at compile time, and code built against old values keeps them
 * until it is rebuilt. Several groups list the same words in different orders, so a code can't be
 * passed from one group to another without a mapping.
 */
namespace MitaRen
{
    /// <summary>
    /// Integer type codes that are stored on entities and compared directly, so existing values
    /// must not be renumbered.
    /// </summary>
    public static class dxTypes
    {
        /// <summary>
        /// WALE is 3 here but 6 in support, so a connection code and a support code can't be
        /// compared with each other.
        /// </summary>
        public static class ConnectionReference
        {
            public const int FREE = 0;
            public const int NODE = 1;
            public const int WALLSEGMENT = 2;
            public const int WALE = 3;
            public const int SUPPORT = 4;
            public const int REFERENCEPOINT = 5;
            public const int BRACELINE = 6;
            public const int WALLITEM = 7;
        }
        public static class positioning
        {
            public const int LEFT = 0;
            public const int MIDDLE = 1;
            public const int RIGHT = 2;
        }
        /// <summary>
        /// Starts at 1, so an unset int field, which is 0, matches neither unit.
        /// </summary>
        public static class units
        {
            public const int ENGLISH = 1;
            public const int METRIC = 2;
        }
        public static class component
        {
            public const int BEAM = 0;
            public const int CONCRETE = 1;
            public const int REBAR = 2;

            public const int LAGGING = 3;

            public const int SHEET = 4;

            public const int ANCHORING_NODE = 5;
        }

        public static class footingTypes
        {
            public const int RECTANGULAR = 0;
            public const int CIRCULAR = 1;
            public const int OCTAGON = 2;

            /// <summary>
            /// Custom footings use 10, which leaves a gap after the built-in shapes.
            /// </summary>
            public const int CUSTOM = 10;
        }

        /// <summary>
        /// EMPTY (-1) sits below the structural codes 0 to 8, so code &gt;= 0 holds for each
        /// structural code and not for EMPTY.
        /// </summary>
        public static class beam
        {
            public const int EMPTY = -1;
            //structural
            public const int HBEAM = 0;
            public const int PIPE = 1;
            public const int RECTANGLE_HOLLOW = 2;
            public const int CHANNEL_SINGLE = 3;
            public const int HBEAM_ASYMETRIC = 4;
            public const int CYLINDER = 5;
            public const int RECTANGLE_SOLID = 6;
            public const int LBEAM = 7;
            public const int CUSTOM = 8;
        }

        /// <summary>
        /// Concrete comes before steel here (0, then 1), the reverse of waleSection, where
        /// STEEL_BEAM is 0 and CONCRETE is 1.
        /// </summary>
        public static class buildingType
        {
            public const int CONCRETEFRAME = 0;
            public const int STEELFRAME = 1;
            public const int TIMBER = 2;


        }


        public static class utilitiesSection
        {
            public const int RECTANGULAR = 0;
            public const int CIRCULAR = 1;
            public const int CIRCULAR_HOLLOW = 2;
            /// <summary>
            /// Custom uses 9, which leaves a gap after the built-in sections.
            /// </summary>
            public const int CUSTOM = 9;

        }

        public static class secondaryWall
        {
            public const int DEFAULT = 0;

        }


        /// <summary>
        /// Codes are not grouped by family: G_BEAM_REVERSE (6) and CIRCULAR_HOLLOW (7) come after
        /// CUSTOM (5), so CUSTOM is not the highest code, and a range check that ends at it would
        /// miss 6 to 10.
        /// </summary>
        public static class concreteSection
        {
            public const int RECTANGULAR = 0;
            public const int T_BEAM = 1;
            public const int T_BEAM_REVERSE = 2;
            public const int G_BEAM = 3;
            public const int CIRCULAR = 4;
            public const int CUSTOM = 5;
            public const int G_BEAM_REVERSE = 6;
            public const int CIRCULAR_HOLLOW = 7;
            public const int OCTAGON = 8;
            public const int STEEL = 9;
            public const int TIMBER = 10;
        }


        /// <summary>
        /// NO_LAGGING (-1) lies outside the material codes 0 to 2. TIMBER is 0 here but 2 in
        /// waleSection, and STEEL is 2 here but 0 there.
        /// </summary>
        public static class lagging
        {
            public const int NO_LAGGING = -1;
            public const int TIMBER = 0;
            public const int CONCRETE = 1;
            public const int STEEL = 2;

        }

        public static class rebar
        {
            //right now concrete section does not use reinforcement
            //rect is implied
            public const int RECTANGLE = 0;
            public const int RADIAL = 1;
            public const int SINGLE = 2;

        }
        /// <summary>
        /// NONE is 0, so an unset int field reads as no shear.
        /// </summary>
        public static class shear
        {
            public const int NONE = 0;
            public const int PARALLEL = 1;
            public const int SPIRAL = 2;
            public const int SINGLE = 3;

        }
        /// <summary>
        /// Numbered apart from beam: HBEAM is 1 here and 0 there, and CYLINDER is 6 here and 5
        /// there, so a beam code is not a shape code. NULL (-1) lies below every shape.
        /// </summary>
        public static class shapes
        {
            public const int NULL = -1;
            public const int RECTANGLE = 0;
            public const int HBEAM = 1;
            public const int PIPE_RECTANGLE = 2;
            public const int PIPE_CYLINDER = 3;
            public const int SINGLE_CHANNEL = 4;
            public const int LBEAM = 5;
            public const int CYLINDER = 6;
            //data structure for unincluded items FIN
            public const int TEST = 1001;
            public const int TEST2 = 1002;

        }
        public static class support
        {
            public const int TIEBACK = 0;
            public const int STRUT = 1;
            public const int RAKER = 2;
            public const int SLAB = 3;
            public const int FIXED = 4;
            public const int SPRING = 5;
            public const int WALE = 6;

        }

        /// <summary>
        /// The order differs from sType in ValriLix.Dtm, where Excavation is 1 and Water is 2; here
        /// WATER is 1 and EXCAVATION is 2, so neither can be cast straight to the other.
        /// </summary>
        public static class surfaceCategory
        {
            public const int GROUND = 0;
            public const int WATER = 1;
            public const int EXCAVATION = 2;
            public const int SOILLAYER = 3;

        }

        public static class surface
        {
            public const int EXTRUDED = 0;
            public const int FULL = 1;

        }



        /// <summary>
        /// Codes run 0 to 9 without gaps; COMBINED (8) and BOXPILE (9) follow RT (7), so CUSTOM (6)
        /// is not the highest code.
        /// </summary>
        public static class wall
        {
            public const int SOLDIERPILE = 0;
            public const int SHEETPILE = 1;
            public const int SECANTPILE = 2;
            public const int TANGENT = 3;
            public const int DIAPHRAGM = 4;
            public const int SPTC = 5;
            public const int CUSTOM = 6;
            public const int RT = 7;

            public const int COMBINED = 8;
            public const int BOXPILE = 9;
        }

        public static class piletype
        {
            public const int REINFORCED_CONCRETE = 0;
            public const int STEEL_I_BEAM = 1;
            public const int STEEL_PIPE = 2;
            public const int STEEL_DOUBLE_CHANNELS = 3;
            public const int CHANNELS = 4;
            public const int PLAIN_CONCRETE_OR_MIX = 5;
        }

        /// <summary>
        /// WaleConnectionType uses 0 and 1, the same numbers as FULL_LENGTH and ATTATCHED_NEXT, so
        /// renumbering either code breaks that match.
        /// </summary>
        public static class waleConnection
        {
            public const int FULL_LENGTH = 0;
            public const int ATTATCHED_NEXT = 1;
            public const int DIAGONAL = 2;
            public const int EXTENDED = 3;

        }
        /// <summary>
        /// Each code is the positioning code minus 1: LEFT goes from 0 to -1, MIDDLE from 1 to 0,
        /// and RIGHT from 2 to 1.
        /// </summary>
        public static class braceLinePositioning
        {
            /// <summary>
            /// Brace line positions are signed, from -1 to 1, unlike positioning, which runs from 0
            /// to 2.
            /// </summary>
            public const int LEFT = -1;
            public const int CENTER = 0;
            public const int RIGHT = 1;

        }
        public static class waleSection
        {
            public const int STEEL_BEAM = 0;
            public const int CONCRETE = 1;
            public const int TIMBER = 2;

        }
        public static class wale
        {
            public const int REGULAR = 0;
            public const int HYDRAULIC = 1;

        }

        /// <summary>
        /// isRelativeTo values: 0 and 1 anchor to the segment ends, and all others need
        /// RelativeItemTag.
        /// </summary>
        public static class wallItemPosition
        {
            public const int RELATIVE_TO_SEGMENTSTART = 0;
            public const int RELATIVE_TO_SEGMENTEND = 1;
            public const int RELATIVE_TO_ITEM = 2;
            public const int RELATIVE_TO_PREVIOUS = 3;
            public const int RELATIVE_TO_NEXT = 4;
            public const int RELATIVE_TO_OUTSIDE = 5;
            public const int RELATIVE_TO_INSIDE = 6;
            public const int RELATIVE_TO_OVER = 7;
            /// <summary>
            /// Items placed below their target are moved down by the target's own height, not their
            /// own.
            /// </summary>
            public const int RELATIVE_TO_BELLOW = 8;

        }

        /// <summary>
        /// Six codes, 0 to 5, with no gaps, so any value outside 0 to 5 matches no soil.
        /// </summary>
        public static class soil
        {
            public const int SAND = 0;
            public const int CLAY = 1;
            public const int SILT = 2;
            public const int GRAVEL = 3;
            public const int IGM = 4;
            public const int ROCK = 5;

        }
    }
}
