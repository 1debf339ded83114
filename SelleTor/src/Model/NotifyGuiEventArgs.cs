using System;
using System.Collections.Generic;

namespace SelleTor.Model
{
    public class NotifyGuiEventArgs:EventArgs
    {
        public string Info { get; set; }

        public Dictionary<int, Dictionary<int, string>> HistoryTablesPerHouse { get; set; }

    }
}
