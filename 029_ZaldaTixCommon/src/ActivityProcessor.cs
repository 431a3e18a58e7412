/*
 * Tags each activity with the user id given at construction, stored as the "enduser.id" tag. The
 * tag is added when the activity starts, and only when the activity is recording all data.
 */
using System.Diagnostics;

namespace ZaldaTix.Common;

public class ActivityProcessor : OpenTelemetry.BaseProcessor<Activity>
{
    #region Fields (1)

    readonly string _userId;

    #endregion Fields

    #region Constructors (1)

    public ActivityProcessor(string userId)
    {
        _userId = userId;
    }

    #endregion Constructors

    #region Methods (1)

    // Public Methods (1) 

    public override void OnStart(Activity data)
    {
        if (data.IsAllDataRequested)
        {
            data.SetTag("enduser.id", _userId);
        }
        base.OnStart(data);
    }

    #endregion Methods
}
