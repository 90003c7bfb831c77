/*
 * Serializable reply that carries countries in an untyped ArrayList plus their metadata.
 * XmlInclude lets XmlSerializer write and read the Country objects held in that list.
 */
using System;
using System.Collections;
using LANBEFEN.Application;

namespace LANBEFEN.Persistence.Navigation
{
    /// <summary>
    /// Summary description for GetCountriesResponse.
    /// </summary>
    [Serializable]
    [System.Xml.Serialization.XmlInclude(typeof(Country))]
    public class GetCountriesResponse
    {
        public ArrayList countries;
        public CountryMetadata metadata;

        public GetCountriesResponse()
        {
        }
    }
}
