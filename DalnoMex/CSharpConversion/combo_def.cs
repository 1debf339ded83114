/*
 * Describes a combo's grid row span, type, name and an extra object, and tracks whether it was
 * added to the grid.
 */
using System;

namespace DalnoMex
{
    public struct combo_def
    {
        public int grid_row;
        public int nof_combo_rows;
        public Type type;
        public string name;
        public object kuku;

        public bool ComboAlreadyAddedToGrid;
        /// <summary>
        /// Because this is a struct, calling this on a copy leaves the original's flag false.
        /// </summary>
        public void comboAddedToGrid()
        {
            ComboAlreadyAddedToGrid = true;
        }
    }
}
