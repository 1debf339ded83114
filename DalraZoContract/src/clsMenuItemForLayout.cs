/*
 * Bundles a page, a set-point page and page containers keyed by two string levels down to object
 * values.
 */
using DalraZo.Contract;
using Velvono.Interfaces.Models;
using System.Collections.Generic;

namespace DalraZo.Contract
{
    public class clsMenuItemForLayout
    {
        public clsPage PageObj { get; set; }
        public clsPage SetPointPageObj { get; set; }

        public Dictionary<string, Dictionary<string, object>> PageContainers { get; set; }
    }
}
