/*
 * Holds the current model and view settings and moves them between memory and two JSON files, one
 * for each part. The constructor fills Settings with factory defaults, so it can be read before
 * Load is called. Load replaces Settings only when both files load, and Save writes each part to
 * its own path, creating the folder first when needed.
 */
using System;
using System.IO;
using System.Text.Json;
using ZaldaTix.Clarity.Model.Options;

namespace ZaldaTix.Clarity
{
	public class SettingsManager : ISettingsManager
	{
		private readonly JsonSerializerOptions _serializationOptions;

		public Settings Settings { get; private set; }

		private IModelSettingsFactory ModelSettingsFactory { get; }
		private IViewSettingsFactory ViewSettingsFactory { get; }
		private string ModelPath { get; }
		private string ViewPath { get; }

		public SettingsManager(
			IModelSettingsFactory modelSettingsFactory,
			string modelPath,
			IViewSettingsFactory viewSettingsFactory,
			string viewPath)
		{
			ModelPath = modelPath;
			ModelSettingsFactory = modelSettingsFactory;
			ViewPath = viewPath;
			ViewSettingsFactory = viewSettingsFactory;
			Settings = new Settings(ModelSettingsFactory.Create(), ViewSettingsFactory.Create());
			// Indented output keeps the saved JSON readable by people.
			_serializationOptions = new JsonSerializerOptions { WriteIndented = true };
		}

		/// <summary>
		/// Load settings from disk.
		/// </summary>
		/// <returns><see langword="true"/> if both settings could be loaded; otherwise, <see langword="false"/>.</returns>
		public bool Load()
		{
			bool modelLoaded = false;
			ModelOptions? modelSettings = ModelSettingsFactory.Create(ModelPath);
			if (modelSettings == null)
			{
				modelSettings = ModelSettingsFactory.Create();
			}
			else
			{
				modelLoaded = true;
			}

			bool viewLoaded = false;
			ViewSettings? viewSettings = ViewSettingsFactory.Create(ViewPath);
			if (viewSettings == null)
			{
				viewSettings = ViewSettingsFactory.Create();
			}
			else
			{
				viewLoaded = true;
			}

			// A partial load leaves the previous Settings in place and returns false.
			bool loaded = modelLoaded && viewLoaded;
			if (modelLoaded && viewLoaded)
			{
				Settings = new Settings(modelSettings, viewSettings);
			}

			return loaded;
		}

		public bool Save()
		{
			// The result becomes true as soon as any one file is written. Any exception ends the
			// save and returns what had been reached, so true can also mean only the model file
			// was written.
			bool saved = false;
			try
			{
				// A bare file name gives an empty folder, which means the current directory.
				string? folder = Path.GetDirectoryName(ModelPath);
				if (!string.IsNullOrEmpty(folder) && !Directory.Exists(folder))
				{
					Directory.CreateDirectory(folder);
				}
				if (string.IsNullOrEmpty(folder) || Directory.Exists(folder))
				{
					// FileMode.Create overwrites any existing file, replacing its previous
					// contents.
					using var stream = new FileStream(ModelPath, FileMode.Create);
					JsonSerializer.Serialize(stream, Settings.Model, _serializationOptions);
					saved = true;
				}

				folder = Path.GetDirectoryName(ViewPath);
				if (!string.IsNullOrEmpty(folder) && !Directory.Exists(folder))
				{
					Directory.CreateDirectory(folder);
				}
				if (string.IsNullOrEmpty(folder) || Directory.Exists(folder))
				{
					using var stream = new FileStream(ViewPath, FileMode.Create);
					JsonSerializer.Serialize(stream, Settings.View, _serializationOptions);
					saved = true;
				}
			}
			catch (Exception)
			{
			}
			return saved;
		}
	}
}
