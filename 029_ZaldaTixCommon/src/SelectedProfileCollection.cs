/*
 * Keeps the user's chosen profiles in a keyed, observable list, and looks them up by a composite
 * "fileKey|profileKey" string. Read rebuilds the list from XML against the files now loaded, and
 * the Save overloads write it back. The Add overloads either return the entry that already exists
 * or create one that copies its section key from an earlier profile of the same file, so the
 * profiles of one file share a section. UsingMetric is shared state: it is set at construction and
 * by SetUnitSystem, and the two-key Add overloads apply it to each new item's filter inputs.
 * SetRunNumbers hands the numbers 1 to 12 to non-reference items that have none.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using LORDATIX;
using LORDATIX.Collections;
using LORDATIX.Profiles;

namespace ZaldaTix.Common
{
    public sealed class SelectedProfileCollection : ObservableKeyedCollection<string, SelectedProfile>
    {
        #region Properties

        /// <summary>
        /// Current unit system for the collection; it is kept in step with SetUnitSystem so that
        /// items added later match the ones already present.
        /// </summary>
        private bool UsingMetric { get; set; }

        #endregion Properties

        #region Constructors

        public SelectedProfileCollection( bool abUsingMetric )
        {
            this.UsingMetric = abUsingMetric;
        }

        #endregion Constructors

        #region Public Members

        public void Read( XmlNode aoNode, IReadOnlyDictionary<string, DataFile> aoFiles )
        {
            // Clearing first makes Read replace the contents instead of merging into them.
            this.Clear();
            foreach( XmlNode node in aoNode.SelectNodes( "SelectedProfiles/SelectedProfile" ) )
            {
                SelectedProfile item = new SelectedProfile( node );
                // A saved entry whose file is not among the loaded files is dropped silently.
                if( aoFiles.TryGetValue( item.FileKey.GetValue(), out DataFile file ) )
                {
                    // If the saved section no longer exists in the file, the file's default
                    // section is used instead.
                    if( ( file.Sections.Contains( item.SectionKey.GetValue() ) == false ) )
                    {
                        item.SectionKey.SetValue( file.DefaultSectionKey.GetValue() );
                    }

                    // When the XML holds the same key twice, only the first occurrence is kept.
                    if( !this.Contains( item.Key ) )
                    {
                        this.Add( item );
                    }
                }
            }
        }

        /// <summary>
        /// Looks up the file key on its own as the item key, and returns the stored entry when one
        /// exists. Otherwise the new item takes its section key from the first existing item with
        /// the same file key.
        /// </summary>
        public SelectedProfile Add( string asFileKey )
        {
            if( this.Contains( asFileKey ) == true )
            {
                return this[asFileKey];
            }

            SelectedProfile oOut = new SelectedProfile( asFileKey );
            foreach( SelectedProfile item in this )
            {
                if( item.FileKey.GetValue() == asFileKey )
                {
                    oOut.SectionKey.SetValue( item.SectionKey.GetValue() );
                    break;
                }
            }

            this.Add( oOut );
            // Returns the stored instance through the indexer, looked up by the new item's Key.
            return this[oOut.Key];
        }

        /// <summary>
        /// Example: Add("A", "P2") while "A|P1" exists with section S creates "A|P2", sets its
        /// units to the collection's system, and copies section S. If "A|P2" already exists, that
        /// entry is returned unchanged.
        /// </summary>
        public SelectedProfile Add( string fileKey, string profileKey )
        {
            if( this.Contains( fileKey, profileKey ) == true )
            {
                return this[fileKey + "|" + profileKey];
            }

            SelectedProfile oOut = new SelectedProfile( fileKey, profileKey );
            oOut.WavelengthFilterInputs.SetUnits( this.UsingMetric );
            foreach( SelectedProfile item in this )
            {
                if( item.FileKey.GetValue() == fileKey )
                {
                    oOut.SectionKey.SetValue( item.SectionKey.GetValue() );
                    break;
                }
            }

            this.Add( oOut );
            return this[oOut.Key];
        }

        public SelectedProfile Add( string fileKey, string profileKey, string defaultSectionKey )
        {
            if( this.Contains( fileKey, profileKey ) == true )
            {
                return this[fileKey + "|" + profileKey];
            }

            SelectedProfile oOut = new SelectedProfile( fileKey, profileKey );
            oOut.WavelengthFilterInputs.SetUnits( this.UsingMetric );
            foreach( SelectedProfile item in this )
            {
                if( item.FileKey.GetValue() == fileKey )
                {
                    oOut.SectionKey.SetValue( item.SectionKey.GetValue() );
                    break;
                }
            }

            // The section key is still empty when no earlier item of the same file supplied one,
            // so the caller's default fills it.
            if( oOut.SectionKey.Length == 0 )
            {
                oOut.SectionKey.SetValue( defaultSectionKey );
            }

            this.Add( oOut );
            return this[oOut.Key];
        }

        public bool Contains( string asFileKey, string asProfileKey )
        {
            return this.Contains( asFileKey + "|" + asProfileKey );
        }

        public bool ContainsFile( string asFileKey )
        {
            return this.Any(item => item.FileKey.GetValue() == asFileKey);
        }

        /// <summary>
        /// Looks up each item's file in aoFiles and returns true as soon as one file reports
        /// mappable data.
        /// </summary>
        public bool HasMappableData( DataFileCollection aoFiles )
        {
            return this.Any(item => aoFiles[item.FileKey.GetValue()].HasMappableData);
        }

        /// <summary>
        /// True when any selected profile's file has at least one route X coordinate.
        /// </summary>
        public bool HasRoutes( DataFileCollection aoFiles )
        {
            return this.Any(item => aoFiles[item.FileKey.GetValue()].RouteCoordinateX.Length > 0);
        }

        public SelectedProfile GetItem( string asFileKey, string asProfileKey )
        {
            return this[asFileKey + "|" + asProfileKey];
        }

        /// <summary>
        /// SingleOrDefault returns null when no item has the number and throws when more than one
        /// does.
        /// </summary>
        public SelectedProfile GetItemByRunNumber( int aiValue )
        {
            return this.SingleOrDefault(item => item.RunNumber.GetValue() == aiValue);
        }

        /// <summary>
        /// The one item flagged as the reference, or null when none is flagged; SingleOrDefault
        /// throws if several are flagged.
        /// </summary>
        public SelectedProfile BasisSelection
        {
            get
            {
                return this.SingleOrDefault(item => item.IsReference.GetValue() == true);
            }
        }

        /// <summary>
        /// File keys in collection order with duplicates removed; the list is built at call time,
        /// so later changes to the collection do not show in the result.
        /// </summary>
        public IEnumerable<string> FileKeys
        {
            get
            {
                List<string> allKeys = new List<string>( this.Count );
                foreach( SelectedProfile item in this )
                {
                    allKeys.Add( item.FileKey.GetValue() );
                }
                return allKeys.Distinct();
            }
        }

        public void Remove( string asFileKey, string asProfileKey )
        {
            this.Remove( asFileKey + "|" + asProfileKey );
        }

        /// <summary>
        /// Walks backwards so that removing an item does not shift the indexes still to be visited.
        /// </summary>
        public void RemoveByFile( string asFileKey )
        {
            for( int i = this.Count - 1; i >= 0; i-- )
            {
                if( this[i].FileKey.GetValue() == asFileKey )
                {
                    this.Remove( this[i].Key );
                }
            }
        }

        /// <summary>
        /// Writes into an existing SelectedProfiles child of the given node rather than creating
        /// one.
        /// </summary>
        public void Save( XmlNode aoParentNode )
        {
            XmlNode oXNode = aoParentNode.SelectSingleNode( "SelectedProfiles" );
            foreach( SelectedProfile item in this )
            {
                item.Save( oXNode );
            }
        }

        /// <summary>
        /// This overload writes the SelectedProfiles wrapper element itself around the items.
        /// </summary>
        public void Save( XmlWriter aoWriter )
        {
            aoWriter.WriteStartElement( "SelectedProfiles" );
            foreach( SelectedProfile item in this )
            {
                item.Save( aoWriter );
            }

            aoWriter.WriteEndElement();
        }

        /// <summary>
        /// Returns the section of the first item for the file, or an empty string when the file has
        /// no selected profile.
        /// </summary>
        public string GetSectionKey( string asFileKey )
        {
            SelectedProfile item = this.FirstOrDefault(aoItem => aoItem.FileKey.GetValue() == asFileKey);
            if( item == null )
            {
                return "";
            }
            else
            {
                return item.SectionKey.GetValue();
            }
        }

        /// <summary>
        /// Run numbers of the non-reference items, sorted ascending; unassigned items appear as 0.
        /// </summary>
        public int[] GetRunNumbers()
        {
            List<int> oOut = new List<int>();
            foreach( SelectedProfile item in this )
            {
                if( item.IsReference.GetValue() == false )
                {
                    oOut.Add( item.RunNumber.GetValue() );
                }
            }

            oOut.Sort();
            return oOut.ToArray();
        }

        /// <summary>
        /// For each number from 1 to 12 that no non-reference item uses yet, the first
        /// non-reference item still at 0 receives it. Example: runs 1, 0, 3, 0 become 1, 2, 3, 4.
        /// Items beyond the twelfth stay at 0.
        /// </summary>
        public void SetRunNumbers()
        {
            for( int i = 1; i <= 12; i++ )
            {
                bool lbFound = false;
                foreach( SelectedProfile item in this )
                {
                    if( ( item.IsReference.GetValue() == false ) && ( item.RunNumber.GetValue() == i ) )
                    {
                        lbFound = true;
                        break;
                    }
                }
                if( lbFound == false )
                {
                    foreach( SelectedProfile item in this )
                    {
                        if( ( item.IsReference.GetValue() == false ) && ( item.RunNumber.GetValue() == 0 ) )
                        {
                            item.RunNumber.SetValue( i );
                            lbFound = true;
                            break;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Updates every existing item first, then stores the flag for items added later.
        /// </summary>
        public void SetUnitSystem( bool abMetric )
        {
            foreach( SelectedProfile item in this )
            {
                item.WavelengthFilterInputs.SetUnits( abMetric );
            }

            this.UsingMetric = abMetric;
        }

        /// <summary>
        /// Sorts the underlying list in place with ProfileComparer; the item keys do not change, so
        /// keyed lookups still find the same items.
        /// </summary>
        public void Sort( IReadOnlyDictionary<string, DataFile> aoFiles )
        {
            ( (List<SelectedProfile>)this.Items ).Sort( new ProfileComparer( aoFiles ) );
        }

        #endregion Public Members

        #region Overrides

        protected override string GetKeyForItem( SelectedProfile item )
        {
            return item.Key;
        }

        public event EventHandler ItemRemoved;

        /// <summary>
        /// Raises ItemRemoved after the base removal, once per removed item, so RemoveByFile raises
        /// it once for each match.
        /// </summary>
        protected override void RemoveItem( int index )
        {
            base.RemoveItem( index );
            this.ItemRemoved?.Invoke(this, EventArgs.Empty);
        }

        #endregion Overrides
    }
}
