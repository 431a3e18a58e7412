/*
 * Pairs model options with view settings; both references are fixed at construction.
 */
using ZaldaTix.Clarity.Model.Options;

namespace ZaldaTix.Clarity
{
	public class Settings
	{
		public ModelOptions Model { get; }

		public ViewSettings View { get; }

		public Settings(ModelOptions model, ViewSettings view)
		{
			Model = model;
			View = view;
		}
	}
}
