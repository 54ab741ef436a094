/*
 * Data classes for one record with a name, address, coordinates and uid. Each record holds a list
 * of named assets, and each asset holds string name/value attribute pairs.
 */
using System;
using System.Collections.Generic;

namespace Controllers.Clientes.Sincronizacion.CiberModels
{
    public class AssetDetail
    {
        public int slcid { get; set; }
        public string slcName { get; set; }
        public string address { get; set; }
        public string latitude { get; set; }
        public string longitude { get; set; }
        public string uid { get; set; }
        public List<Asset> assets { get; set; }
    }

    public class Asset
    {
        public string assetName { get; set; }
        public List<Attribute> attributes { get; set; }
    }

    /// <summary>
    /// Inside this namespace the name Attribute refers to this class, not System.Attribute.
    /// </summary>
    public class Attribute
    {
        public string attributeName { get; set; }
        public string attributeValue { get; set; }
    }
}
