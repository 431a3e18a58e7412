/*
 * Holds the settings for one wavelength filter: the filter type, a flag for an extra 250 mm filter
 * used with IRI, and eight cutoff lengths in feet or meters, each with a default. All of them are
 * registered in one PropertyCollection, so XML read and write, unit switching and change
 * notification work on every setting together. Any change to a property is re-raised as
 * ValueChanged. CopyFrom switches events off while it copies, and ToString describes the chosen
 * filter with only the cutoffs that filter uses.
 */
using System;
using System.Xml;
using System.Xml.XPath;
using LORDATIX;
using LORDATIX.Properties;

namespace ZaldaTix.Common
{
    public sealed class WavelengthFilterInputs
    {
        #region Properties

        /// <summary>
        /// The one collection that Read, Save and SetUnits work on; a property must be added here
        /// to be saved, loaded or unit-switched.
        /// </summary>
        private PropertyCollection Properties { get; }

        #endregion Properties

        #region Constructors

        public WavelengthFilterInputs()
        {
            this.Properties = new PropertyCollection();
            // Each property gets a numeric ID from eProperty and a name string; the collection
            // passes the ID to its change handler.
            this.FilterType = new WavelengthFilterType( eProperty.FilterType, "FilterType" );
            this.Properties.Add( this.FilterType );

            this.Apply250Filter = new TGBoolean( eProperty.Apply250Filter, "Apply250Filter" );
            this.Properties.Add( this.Apply250Filter );

            this.LPShortCutoff = new TGSingle( eProperty.BWLPShortCutoff, "BWLPShortCutoff" );
            this.LPShortCutoff.InitializeUnits( false, LORDATIX.Units.eUnit.Feet, LORDATIX.Units.eUnit.Meters );
            this.LPShortCutoff.SetValue( 1.97F );
            this.Properties.Add( this.LPShortCutoff );

            this.HPLongCutoff = new TGSingle( eProperty.BWHPLongCutoff, "BWHPLongCutoff" );
            this.HPLongCutoff.SetValue( 100F );
            this.HPLongCutoff.InitializeUnits( false, LORDATIX.Units.eUnit.Feet, LORDATIX.Units.eUnit.Meters );
            this.Properties.Add( this.HPLongCutoff );

            this.BPShortCutoff = new TGSingle( eProperty.BWBPShortCutoff, "BWBPShortCutoff" );
            this.BPShortCutoff.InitializeUnits( false, LORDATIX.Units.eUnit.Feet, LORDATIX.Units.eUnit.Meters );
            this.BPShortCutoff.SetValue( 5F );
            this.Properties.Add( this.BPShortCutoff );

            this.BPLongCutoff = new TGSingle( eProperty.BWBPLongCutoff, "BWBPLongCutoff" );
            this.BPLongCutoff.InitializeUnits( false, LORDATIX.Units.eUnit.Feet, LORDATIX.Units.eUnit.Meters );
            this.BPLongCutoff.SetValue( 100F );
            this.Properties.Add( this.BPLongCutoff );

            this.MAShortCutoff = new TGSingle( eProperty.MALPShortCutoff, "MALPShortCutoff" );
            this.MAShortCutoff.InitializeUnits( false, LORDATIX.Units.eUnit.Feet, LORDATIX.Units.eUnit.Meters );
            this.MAShortCutoff.SetValue( 0.82F );
            this.Properties.Add( this.MAShortCutoff );

            this.MALongCutoff = new TGSingle( eProperty.MAHPLongCutoff, "MAHPLongCutoff" );
            this.MALongCutoff.InitializeUnits( false, LORDATIX.Units.eUnit.Feet, LORDATIX.Units.eUnit.Meters );
            this.MALongCutoff.SetValue( 150F );
            this.Properties.Add( this.MALongCutoff );

            this.MABPShortCutoff = new TGSingle( eProperty.MABPShortCutoff, "MABPShortCutoff" );
            this.MABPShortCutoff.InitializeUnits( false, LORDATIX.Units.eUnit.Feet, LORDATIX.Units.eUnit.Meters );
            this.MABPShortCutoff.SetValue( 0.82F );
            this.Properties.Add( this.MABPShortCutoff );

            this.MABPLongCutoff = new TGSingle( eProperty.MABPLongCutoff, "MABPLongCutoff" );
            this.MABPLongCutoff.InitializeUnits( false, LORDATIX.Units.eUnit.Feet, LORDATIX.Units.eUnit.Meters );
            this.MABPLongCutoff.SetValue( 150F );
            this.Properties.Add( this.MABPLongCutoff );

            // Subscribes once, so that a change to any of the ten properties reaches ValueChanged
            // listeners.
            this.Properties.ValueChanged += this.moProperties_ValueChanged;
        }

        #endregion Constructors

        #region Members

        public WavelengthFilterType FilterType { get; }

        public TGBoolean Apply250Filter { get; }

        public TGSingle LPShortCutoff { get; }

        public TGSingle HPLongCutoff { get; }

        public TGSingle BPShortCutoff { get; }

        public TGSingle BPLongCutoff { get; }

        public TGSingle MAShortCutoff { get; }

        public TGSingle MALongCutoff { get; }

        public TGSingle MABPShortCutoff { get; }

        public TGSingle MABPLongCutoff { get; }

        /// <summary>
        /// Both XML overloads fill the same collection, so each reads every registered property
        /// from the given node.
        /// </summary>
        public void Read( XPathNavigator aoNode )
        {
            XMLReader.LoadData( this.Properties, aoNode );
        }

        public void Read( XmlNode aoNode )
        {
            XMLReader.LoadData( this.Properties, aoNode );
        }

        /// <summary>
        /// Reading from another instance is the same as CopyFrom.
        /// </summary>
        public void Read( WavelengthFilterInputs aoSource )
        {
            this.CopyFrom( aoSource );
        }

        public void CopyFrom( WavelengthFilterInputs aoSource )
        {
            // Turns the collection's events off for the copy so that it does not fire one change
            // per property, then turns them back on at the end.
            this.Properties.AllowEvents = false;
            this.Apply250Filter.SetValue( aoSource.Apply250Filter.GetValue() );
            // Each cutoff is copied together with the source's unit ID, so the number is read in
            // the source's unit rather than this instance's.
            this.BPLongCutoff.SetValue( aoSource.BPLongCutoff.GetValue(), aoSource.BPLongCutoff.Unit.ID );
            this.BPShortCutoff.SetValue( aoSource.BPShortCutoff.GetValue(), aoSource.BPShortCutoff.Unit.ID );
            this.FilterType.SetValue( aoSource.FilterType.GetValue() );
            this.HPLongCutoff.SetValue( aoSource.HPLongCutoff.GetValue(), aoSource.HPLongCutoff.Unit.ID );
            this.LPShortCutoff.SetValue( aoSource.LPShortCutoff.GetValue(), aoSource.LPShortCutoff.Unit.ID );
            this.MABPLongCutoff.SetValue( aoSource.MABPLongCutoff.GetValue(), aoSource.MABPLongCutoff.Unit.ID );
            this.MABPShortCutoff.SetValue( aoSource.MABPShortCutoff.GetValue(), aoSource.MABPShortCutoff.Unit.ID );
            this.MALongCutoff.SetValue( aoSource.MALongCutoff.GetValue(), aoSource.MALongCutoff.Unit.ID );
            this.MAShortCutoff.SetValue( aoSource.MAShortCutoff.GetValue(), aoSource.MAShortCutoff.Unit.ID );
            this.Properties.AllowEvents = true;
        }

        public void Save( XmlNode aoNode )
        {
            XMLWriter.Write( this.Properties, aoNode );
        }

        public void Save( XmlWriter aoWriter )
        {
            XMLWriter.Write( this.Properties, aoWriter );
        }

        /// <summary>
        /// Switches every registered property, so all cutoffs move between feet and meters
        /// together.
        /// </summary>
        public void SetUnits( bool abMetric )
        {
            this.Properties.SetUnitSystem( abMetric );
        }

        /// <summary>
        /// Overrides object.ToString, so this text appears whether called through a
        /// WavelengthFilterInputs reference or through an object reference.
        /// </summary>
        public override string ToString()
        {
            string lsText = this.FilterType.ToString();
            // Adds only the cutoffs the chosen filter uses. Example: a Butterworth bandpass set to
            // 5 and 100 reads "<type> (5 to 100 <unit>)", with both numbers under the short
            // cutoff's unit. Filter types not listed get the type text alone.
            switch( this.FilterType.GetValue() )
            {
                case eWavelengthFilterType.Butterworth3Highpass:
                    lsText = lsText + " (" + this.HPLongCutoff.ToString() + " " + this.HPLongCutoff.Unit.ToString() + ")";
                    break;

                case eWavelengthFilterType.Butterworth3Lowpass:
                    lsText = lsText + " (" + this.LPShortCutoff.ToString() + " " + this.LPShortCutoff.Unit.ToString() + ")";
                    break;

                case eWavelengthFilterType.Butterworth4Bandpass:
                    lsText = lsText + " (" + this.BPShortCutoff.ToString() + " to " + this.BPLongCutoff.ToString() + " " + this.BPShortCutoff.Unit.ToString() + ")";
                    break;

                case eWavelengthFilterType.IRI:
                    // The "250mm" wording is fixed text and does not follow the unit system.
                    if( this.Apply250Filter.GetValue() == true )
                    {
                        lsText = lsText + " (with 250mm Filter)";
                    }
                    else
                    {
                        lsText = lsText + " (without 250mm Filter)";
                    }

                    break;

                case eWavelengthFilterType.MovingAverageBandpass:
                    lsText = lsText + " (" + this.MABPShortCutoff.ToString() + " to " + this.MABPLongCutoff.ToString() + " " + this.MABPShortCutoff.Unit.ToString() + ")";
                    break;

                case eWavelengthFilterType.MovingAverageHighpass:
                    lsText = lsText + " (" + this.MALongCutoff.ToString() + " " + this.MALongCutoff.Unit.ToString() + ")";
                    break;

                case eWavelengthFilterType.MovingAverageLowpass:
                    lsText = lsText + " (" + this.MAShortCutoff.ToString() + " " + this.MAShortCutoff.Unit.ToString() + ")";
                    break;
            }
            return lsText;
        }

        #endregion Members

        #region Private Classes

        /// <summary>
        /// Property IDs from 1 to 10, one for each setting; the collection passes them back in
        /// change events.
        /// </summary>
        private static class eProperty
        {
            public const int FilterType = 1;
            public const int Apply250Filter = 2;
            public const int BWLPShortCutoff = 3;
            public const int BWHPLongCutoff = 4;
            public const int BWBPShortCutoff = 5;
            public const int BWBPLongCutoff = 6;
            public const int MALPShortCutoff = 7;
            public const int MAHPLongCutoff = 8;
            public const int MABPShortCutoff = 9;
            public const int MABPLongCutoff = 10;
        }

        #endregion Private Classes

        #region Overrides

        public event EventHandler ValueChanged;

        /// <summary>
        /// The property ID is not used, so listeners learn only that some setting changed.
        /// </summary>
        private void moProperties_ValueChanged( int aiID )
        {
            this.ValueChanged?.Invoke(this, EventArgs.Empty);
        }

        #endregion Overrides
    }
}
