/*
 * Holds one favorite table's identifiers, names, status and XML metadata as public fields.
 * Construction resets each field to null or zero, except Status, which becomes
 * FavoritesObjectStatus.Unspecified.
 */
using System;

namespace ZALVINOR.PressReleaseTables
{
    [Serializable()]
    public class FavoritesTable
    {
        public int Id;
        public string Name;
        public string TablesetId;
        public string InternalName;
        public string FullName;
        public string ShortName;
        public FavoritesObjectStatus Status;
        public string XMLMetadata; 

        /// <summary>
        /// Status is set explicitly to Unspecified, so a new instance starts with that named status
        /// rather than whatever the enum's default happens to be.
        /// </summary>
        private void default_initialization()
        {
            Id = 0;
            Name = null;
            TablesetId = null;
            InternalName = null;
            FullName = null;
            ShortName = null;
            Status = FavoritesObjectStatus.Unspecified;
            XMLMetadata = null;
        }

        public FavoritesTable()
        {
            default_initialization();
        }
    }
}
