/*
 * Edits the joints of one profile in a data file, plus the editor's joint-detection settings. The
 * constructor fills the fixed choice lists, runs Refresh to load profiles, captions, unit ranges
 * and settings, and only then wires the commands and collection events. Choosing a profile
 * rebuilds Joints from that profile's Joint models through LoadJoints. Edits to a row's location
 * or type are written back to its Joint, spacings are recomputed and the editor model is marked
 * changed. Locations are shown in mileposts or distance units but stored as a sample index, so
 * most paths need a selected profile for GetSelectedProfile.
 */
using CommunityToolkit.Mvvm.Input;
using ZaldaTix.Common;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows;
using LORDATIX;
using LORDATIX.Collections;
using LORDATIX.Profiles;
using LORDATIX.Units;
using LORDATIX.UI.Win;
using LORDATIX.Properties;
using System.Collections.Specialized;
using ZaldaTix.Languages;

namespace ZaldaTix.WinForms;



public class EditorJointsVM
{
    #region Constructors

    public EditorJointsVM(Common.Editor editorModel, DataFile file, UnitInformation units)
    {
        EditorModel = editorModel;
        CurrentFile = file;
        Units = units;
        Joints = new ObservableItemCollection<JointVM>();
        Profiles = new Collection<ListItem<string>>();
        JointTypes = new Collection<ListItem<eJointNote>>();
        JointTypes.Add(new ListItem<eJointNote>(LORDATIX.Profiles.JointType.ToString(eJointNote.Joint), eJointNote.Joint));
        JointTypes.Add(new ListItem<eJointNote>(LORDATIX.Profiles.JointType.ToString(eJointNote.Crack), eJointNote.Crack));
        MethodTypes = new Collection<ListItem<eJointIDMethod>>();
        MethodTypes.Add(new ListItem<eJointIDMethod>(JointIDMethod.ToString(eJointIDMethod.MSDot), eJointIDMethod.MSDot));
        MethodTypes.Add(new ListItem<eJointIDMethod>(JointIDMethod.ToString(eJointIDMethod.Pattern), eJointIDMethod.Pattern));
        MethodTypes.Add(new ListItem<eJointIDMethod>(JointIDMethod.ToString(eJointIDMethod.Undefined), eJointIDMethod.Undefined));
        ProfilesLabel = Strings.Profile;
        TypeLabel = Strings.Description;
        FindJointsCaption = Strings.FindJoints;
        Refresh();

        AddLocationCommand = new RelayCommand(AddLocation);
        RemoveLocationCommand = new RelayCommand<JointVM>(RemoveLocation);
        RemoveFileJointsCommand = new RelayCommand(RemoveFileJoints);
        RemoveProfileJointsCommand = new RelayCommand(RemoveProfileJoints);
        FindJointsCommand = new RelayCommand(FindJoints);
        CopyJointsToClipboardCommand = new RelayCommand<bool>(CopyJointsToClipboard);
        PasteJointsCommand = new RelayCommand<string>(PasteJoints);


        // The handlers are attached after Refresh, so the rows built during construction neither
        // notify the editor nor touch the profile model.
        Joints.CollectionChanged += Joints_CollectionChanged;
        Joints.ItemPropertyChanged += Joints_ItemPropertyChanged;
    }

    #endregion Constructors

    #region Changes in ItemVMs

    /// <summary>
    /// Only Add and Remove are acted on; other actions are ignored. An Add needs no model work
    /// because AddLocation puts the Joint into the profile before adding its row.
    /// </summary>
    private void Joints_CollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
    {
        if (IsLoading)
        {
            return;
        }

        switch (e.Action)
        {
            case NotifyCollectionChangedAction.Add:
                EditorModel.NotifyChanged();
                break;
            case NotifyCollectionChangedAction.Remove:
                Profile currentProfile = null;
                // If no profile is selected or its key is not in the file, the removed rows'
                // Joints stay in the model, yet the editor is still notified.
                if (SelectedProfile != null && CurrentFile.Profiles.TryGetValue(SelectedProfile.Value, ref currentProfile))
                {
                    foreach (JointVM item in e.OldItems)
                    {
                        currentProfile.Joints.Remove(item.Joint);
                    }
                }
                EditorModel.NotifyChanged();
                break;
        }
    }

    private void Joints_ItemPropertyChanged(JointVM sender, PropertyChangedEventArgs e)
    {
        // Any other property, such as Spacing written by UpdateSpacings, falls through, so
        // recomputing spacings does not re-enter this handler.
        switch (e.PropertyName)
        {
            case nameof(JointVM.Location):
                // The shown value is turned back into a clamped sample index, and spacings are
                // recomputed because neighbours may now be nearer or farther.
                SetJointLocation(sender.Joint, sender.Location);
                UpdateSpacings();
                EditorModel.NotifyChanged();
                break;
            case nameof(JointVM.Type):
                sender.Joint.JointNote.SetValue(sender.Type.Value);
                UpdateSpacings();
                EditorModel.NotifyChanged();
                break;
        }
    }

    #endregion Changes in ItemVMs

    #region Commands

    public System.Windows.Input.ICommand AddLocationCommand { get; }

    private void AddLocation()
    {
        // A new Joint keeps its default location index. It goes into the profile first so the
        // model already holds it when the Add event fires.
        Joint joint = new Joint();
        GetSelectedProfile().Joints.Add(joint);
        JointVM vm = new JointVM(joint);
        Joints.Add(vm);
    }

    public System.Windows.Input.ICommand RemoveLocationCommand { get; }

    private void RemoveLocation(JointVM location)
    {
        Joints.Remove(location);
    }

    public System.Windows.Input.ICommand RemoveFileJointsCommand { get; }

    /// <summary>
    /// Clears the joints of every profile in the file, not only the selected one, then reloads the
    /// now empty list.
    /// </summary>
    private void RemoveFileJoints()
    {
        foreach (Profile profile in CurrentFile.Profiles)
        {
            profile.Joints.Clear();
        }
        LoadJoints();

        EditorModel.NotifyChanged();
    }

    public System.Windows.Input.ICommand RemoveProfileJointsCommand { get; }

    private void RemoveProfileJoints()
    {
        GetSelectedProfile().Joints.Clear();
        LoadJoints();

        EditorModel.NotifyChanged();
    }

    public System.Windows.Input.ICommand FindJointsCommand { get; }

    /// <summary>
    /// Detection runs inside a telemetry activity that spans only the editor call; LoadJoints then
    /// shows what it produced for the selected profile.
    /// </summary>
    private void FindJoints()
    {
        using (ZaldaTix.Wpf.TelemetryUtils.Instrumentation.StartActivity("EditorJointsVM.FindJoints"))
        {
            EditorModel.FindJoints(CurrentFile);
        }
        LoadJoints();
    }

    public System.Windows.Input.ICommand CopyJointsToClipboardCommand { get; }

    /// <summary>
    /// Writes one tab-separated row per joint, e.g. "12.5\tJoint\t48", with an optional header
    /// built from the same labels PasteJoints looks for, so headed text can be pasted back. Values
    /// use default double formatting, not LocationFormat, and a NaN spacing appears as "NaN".
    /// </summary>
    private void CopyJointsToClipboard(bool includeHeaders)
    {
        StringBuilder builder = new StringBuilder();

        //Header
        if (includeHeaders)
        {
            builder.Append(LocationsLabel);
            builder.Append('\t');
            builder.Append(TypeLabel);
            builder.Append('\t');
            builder.Append(SpacingLabel);
            builder.AppendLine();
        }

        //Data
        foreach (var item in Joints)
        {
            builder.Append(item.Location);
            builder.Append('\t');
            builder.Append(item.Type?.Text);
            builder.Append('\t');
            builder.Append(item.Spacing);
            builder.AppendLine();
        }

        try
        {
            // Passing true asks the clipboard to keep the text after the program exits; any
            // clipboard exception is swallowed, so a failed copy is silent.
            Clipboard.SetDataObject(builder.ToString(), true);
        }
        catch { }
    }

    public System.Windows.Input.ICommand PasteJointsCommand { get; }

    /// <summary>
    /// The first line must be a header. Location and type columns are found by case-insensitive
    /// match against LocationsLabel and TypeLabel; if either is absent nothing is pasted. Rows are
    /// read until the first blank line or the end. For example, header "Location\tType\tSpacing"
    /// gives indexes 0 and 1, and the row "105.2\tCrack" splits into 2 fields, so it is accepted.
    /// </summary>
    private void PasteJoints(string text)
    {
        if (string.IsNullOrWhiteSpace(text))
        {
            return;
        }

        int locationIndex = -1;
        int typeIndex = -1;
        string[] lineSplit = new string[10];
        int splitCount;
        StringSplitter split = new StringSplitter(lineSplit, '\t');

        var joints = new List<Joint>();

        using (StringReader reader = new StringReader(text))
        {
            //Get header
            string line = reader.ReadLine();
            splitCount = split.Split(line);
            for (int i = 0; i < splitCount; i++)
            {
                if (lineSplit[i].Equals(LocationsLabel, StringComparison.OrdinalIgnoreCase))
                {
                    locationIndex = i;
                }
                else if (lineSplit[i].Equals(TypeLabel, StringComparison.OrdinalIgnoreCase))
                {
                    typeIndex = i;
                }
            }
            if (locationIndex != -1 && typeIndex != -1)
            {
                while (true)
                {
                    line = reader.ReadLine();
                    if (string.IsNullOrWhiteSpace(line))
                    {
                        break;
                    }

                    Joint joint = new Joint();

                    splitCount = split.Split(line);

                    // Rows with too few fields to reach both columns are skipped instead of adding
                    // a joint.
                    if (locationIndex < splitCount && typeIndex < splitCount)
                    {
                        //Location
                        if (double.TryParse(lineSplit[locationIndex], out double location))
                        {
                            SetJointLocation(joint, location);
                        }

                        //Type
                        ListItem<eJointNote> type = JointTypes.SingleOrDefault(item => item.Text == lineSplit[typeIndex]);
                        if (type != null)
                        {
                            joint.JointNote.SetValue(type.Value);
                        }

                        joints.Add(joint);
                    }
                }
            }
        }

        //Add new joints
        if (joints.Count > 0)
        {
            // A paste with at least one row replaces all joints of the selected profile rather
            // than appending to them.
            JointCollection collection = GetSelectedProfile().Joints;
            collection.Clear();
            foreach (Joint item in joints)
            {
                collection.Add(item);
            }

            LoadJoints();
        }
    }

    #endregion Commands

    #region Properties

    #region Internal

    private ListItem<eJointIDMethod> _selectedMethod;

    private ListItem<string> _selectedProfile;

    private string _nominalJointSpacing;

    private bool _useSkewedJoints;

    #endregion

    #region Captions

    public string ProfilesLabel { get; }

    public string DetectionMethodCaption { get; private set; }

    public string UseSkewedJointsCaption { get; private set; }

    public string LocationsLabel { get; private set; }

    public string SpacingLabel { get; private set; }

    public string NominalSpacingLabel { get; private set; }

    public double MinimumLocation { get; private set; }

    public double MaximumLocation { get; private set; }

    public string TypeLabel { get; }

    public string FindJointsCaption { get; }

    public bool IsLoading { get; set; }

    public string LocationFormat { get; private set; }

    public string SpacingFormat { get; private set; }

    #endregion Captions

    #region Models

    public DataFile CurrentFile { get; }

    #endregion Models

    #region Collections

    public ObservableItemCollection<JointVM> Joints { get; }

    public Collection<ListItem<string>> Profiles { get; }

    #endregion Collections

    #region Objects

    public UnitInformation Units { get; }

    public Editor EditorModel { get; }

    #endregion Objects

    #region Options

    public Collection<ListItem<eJointNote>> JointTypes { get; }

    public Collection<ListItem<eJointIDMethod>> MethodTypes { get; }

    public ListItem<eJointIDMethod> SelectedMethod
    {
        get { return _selectedMethod; }
        set
        {
            // The field is always stored, but the editor model is written only outside Refresh, so
            // loading from the model does not write back into it.
            _selectedMethod = value;
            if (IsLoading)
            {
                return;
            }
            if (value != null)
            {
                EditorModel.JointDetectionMethod.SetValue(value.Value);
            }
        }
    }

    public ListItem<string> SelectedProfile
    {
        get { return _selectedProfile; }
        set
        {
            // Joints are rebuilt only when the selection actually changes.
            if (_selectedProfile != value)
            {
                _selectedProfile = value;
                LoadJoints();
            }
        }
    }

    #endregion Options

    #region Values

    public string NominalJointSpacing
    {
        get { return _nominalJointSpacing; }
        set
        {
            _nominalJointSpacing = value;
            if (IsLoading)
            {
                return;
            }
            // Text that does not parse as a float is kept for display while the model keeps its
            // previous spacing.
            if (float.TryParse(value, out float result))
            {
                EditorModel.NominalJointSpacing.SetValue(result);
            }
        }
    }

    public bool UseSkewedJoints
    {
        get { return _useSkewedJoints; }
        set
        {
            _useSkewedJoints = value;
            if (IsLoading)
            {
                return;
            }
            EditorModel.UseSkewedJoints.SetValue(value);
        }
    }

    #endregion Values

    #endregion Properties

    #region Subroutines

    /// <summary>
    /// Gets the currently selected profile.
    /// </summary>
    public Profile GetSelectedProfile() => CurrentFile.Profiles[SelectedProfile.Value];

    /// <summary>
    /// Runs with IsLoading set so that the setters and the collection handler do not push values
    /// back into the model. The previous profile key is captured before the list is rebuilt, so the
    /// same profile is reselected if it still exists; otherwise the first one is chosen, or none if
    /// the file has no profiles.
    /// </summary>
    public void Refresh()
    {
        IsLoading = true;

        var selectedProfileKey = SelectedProfile?.Value;

        //Profiles
        Profiles.Clear();
        foreach (Profile profile in CurrentFile.Profiles)
        {
            Profiles.Add(new ListItem<string>(profile.Name.GetValue(), profile.Key));
        }
        // Each assignment may run LoadJoints, which fills Joints for the newly chosen profile.
        SelectedProfile = Profiles.FirstOrDefault(item => item.Value == selectedProfileKey);
        if (SelectedProfile == null)
        {
            SelectedProfile = Profiles.FirstOrDefault();
        }

        var distanceUnit = EditorModel.NominalJointSpacing.Unit;
        NominalSpacingLabel = $"{Strings.NominalJointSpacing} ({distanceUnit})";
        NominalJointSpacing = EditorModel.NominalJointSpacing.ToString();

        //Method
        eJointIDMethod method = EditorModel.JointDetectionMethod.GetValue();
        DetectionMethodCaption = Strings.JointIDMethod;
        SelectedMethod = MethodTypes.SingleOrDefault(item => item.Value == method);

        //Bituminous Joints
        UseSkewedJointsCaption = Strings.SkewedJoints;
        UseSkewedJoints = EditorModel.UseSkewedJoints.GetValue();

        //Min and Max
        if (Units.UsingMileposts)
        {
            // The range runs from the first sample to the last, NumPoints - 1.
            MinimumLocation = CurrentFile.GetMilepost(0);
            MaximumLocation = CurrentFile.GetMilepost(CurrentFile.NumPoints.GetValue() - 1);
        }
        else
        {
            MinimumLocation = CurrentFile.GetDistance(0, Units.DistanceUnit);
            MaximumLocation = CurrentFile.GetDistance(CurrentFile.NumPoints.GetValue() - 1, Units.DistanceUnit);
        }
        LocationsLabel = Units.LocationText;
        // Six decimals when the location unit is feet or meters, three for any other unit.
        LocationFormat = (Units.DistanceUnit == eUnit.Feet || Units.DistanceUnit == eUnit.Meters) ? "f6" : "f3";
        // Spacing is labelled in millimeters for metric and inches otherwise, the same units
        // UpdateSpacings converts into.
        var spacingUnit = Units.UsingMetric ? UnitConversion.Units[eUnit.Millimeters] : UnitConversion.Units[eUnit.Inches];
        SpacingFormat = "f1";
        SpacingLabel = $"{Strings.Spacing} ({spacingUnit})";

        IsLoading = false;
    }

    /// <summary>
    /// Each stored sample index is converted to a milepost or to a distance in the current unit. A
    /// note value with no JointTypes entry leaves Type null. Spacings are filled in once all rows
    /// exist.
    /// </summary>
    private void LoadJoints()
    {
        Joints.Clear();
        if (SelectedProfile == null)
        {
            return;
        }
        {
            foreach (Joint joint in GetSelectedProfile().Joints)
            {
                //Location
                double location;
                if (Units.UsingMileposts)
                {
                    location = CurrentFile.GetMilepost(joint.LocationIndex.GetValue());
                }
                else
                {
                    location = CurrentFile.GetDistance(joint.LocationIndex.GetValue(), Units.DistanceUnit);
                }

                // Location is set in the initializer, before the row joins Joints, so it does not
                // trigger SetJointLocation and rewrite the index.
                var vm = new JointVM(joint)
                {
                    Location = location
                };

                //Type
                vm.Type = JointTypes.SingleOrDefault(item => item.Value == joint.JointNote.GetValue());

                Joints.Add(vm);
            }
            UpdateSpacings();
        }
    }

    /// <summary>
    /// GetJointSpacings gives spacings keyed by joint, which are scaled by the sample interval in
    /// millimeters or inches. For example, 40 with a 25 mm interval shows as 1000. Joints missing
    /// from the result, or with a NaN spacing, show NaN.
    /// </summary>
    private void UpdateSpacings()
    {
        //Spacings
        eUnit distanceUnit;
        if (Units.UsingMetric)
        {
            distanceUnit = eUnit.Millimeters;
        }
        else
        {
            distanceUnit = eUnit.Inches;
        }

        var sampleSpacing = CurrentFile.SampleInterval.GetValue(distanceUnit);
        var spacings = GetSelectedProfile().Joints.GetJointSpacings();
        foreach (var vm in Joints)
        {
            if (spacings.TryGetValue(vm.Joint.Key, out var spacing))
            {
                if (double.IsNaN(spacing))
                {
                    spacing = double.NaN;
                }
                else
                {
                    spacing *= sampleSpacing;
                }
            }
            else
            {
                spacing = double.NaN;
            }
            vm.Spacing = spacing;
        }
    }

    /// <summary>
    /// Inverts the mapping LoadJoints uses. For example, start 100.0, interval 0.25 and location
    /// 101.0 give index 4. Results below 0 or past NumPoints - 1 are clamped to the ends, and a
    /// fractional index is stored as is. If the calculation throws, index 0 is stored.
    /// </summary>
    private void SetJointLocation(Joint joint, double location)
    {
        double start;
        if (Units.UsingMileposts)
        {
            start = CurrentFile.GetMilepost(0);
        }
        else
        {
            start = CurrentFile.GetDistance(0, Units.DistanceUnit);
        }
        // The interval is read in the current distance unit so that it matches the units of the
        // location and the start.
        var sampleInterval = CurrentFile.SampleInterval.GetValue(Units.DistanceUnit);

        //Find index
        double index;
        int maxIndex = CurrentFile.NumPoints.GetValue() - 1;
        try
        {
            index = (location - start) / sampleInterval;
            if (index < 0)
            {
                index = 0;
            }
            else if (index > maxIndex)
            {
                index = maxIndex;
            }
        }
        catch { index = 0; }

        joint.LocationIndex.SetValue(index);
    }

    #endregion Subroutines
}
