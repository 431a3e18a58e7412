/*
 * Contract for creating longitudinal and transverse profile view models for a pavement surface and
 * scale; the transverse one also takes rutting options.
 */
using ZaldaTix.Clarity.Api;
using ZaldaTix.Clarity.Model;
using ZaldaTix.Clarity.Model.Options;

namespace ZaldaTix.Clarity.Profiles
{
    public interface IProfileViewModelFactory
    {
        LongitudinalProfileViewModel CreateLongitudinal(PavementSurface surface, Scale scale);
        TransverseProfileViewModel CreateTransverse(PavementSurface surface, Scale scale, RuttingOptions ruttingOptions);
    }
}
