using System;
using System.Linq;
using System.Xml;
using LORDATIX.Profiles;
using LORDATIX.Units;
using Xunit;
using ZaldaTix.Common;

namespace ZaldaTix.Tests
{
    /// <summary>
    /// Tests of the analyses in ZaldaTix.Common.Core (029): each takes its inputs from its
    /// built-in template and refuses to run with no profile selected.
    /// </summary>
    public class CommonTests
    {
        private static UnitInformation UsUnits => new UnitInformation(false, false, eUnit.Feet, eUnit.Inches);

        [Fact]
        public void StraightedgeLoadsItsTemplateAndRefusesAnEmptySelection()
        {
            var analysis = new Common.Analyses.RSE.Analysis(false, null);
            analysis.StraightedgeLength.SetValue(3f);
            analysis.LoadFromTemplate(new AnalysisTemplate(Common.Analyses.RSE.Analysis.CreateTemplateXml()), UsUnits);
            Assert.Equal(10f, analysis.StraightedgeLength.GetValue(eUnit.Feet), 3);
            Assert.Equal(0.1f, analysis.DeviationThreshold.GetValue(eUnit.Inches), 3);
            Assert.False(analysis.Validate());
            Assert.NotEmpty(analysis.ValidationMessages);
        }

        [Fact]
        public void ProfilographLoadsItsTemplateAndRefusesAnEmptySelection()
        {
            var analysis = new Common.Analyses.PG.Analysis(false, null);
            analysis.WheelCount.SetValue(2);
            analysis.BlankingBand.SetValue(1f);
            analysis.LoadFromTemplate(new AnalysisTemplate(Common.Analyses.PG.Analysis.CreateTemplateXml()), UsUnits);
            Assert.Equal(12, analysis.WheelCount.GetValue());
            Assert.Equal(0.2f, analysis.BlankingBand.GetValue(eUnit.Inches), 3);
            Assert.False(analysis.Validate());
        }

        [Fact]
        public void CurlAndWarpLoadsItsTemplateAndRefusesAnEmptySelection()
        {
            var analysis = new Common.Analyses.CW.Analysis(UsUnits, null);
            var template = new AnalysisTemplate(Common.Analyses.CW.Analysis.CreateTemplateXml());
            analysis.LoadFromTemplate(template, UsUnits);
            Assert.Equal(eAnalysisType.CurlAndWarp, template.AnalysisType.GetValue());
            Assert.Equal(template.Key.GetValue(), analysis.TemplateKey.GetValue());
            Assert.False(analysis.Validate());
        }

        [Fact]
        public void ScreenerLoadsItsTemplateAndRefusesAnEmptySelection()
        {
            var analysis = new Common.Analyses.Screener.Analysis(UsUnits, null);
            var template = new AnalysisTemplate(Common.Analyses.Screener.Analysis.CreateTemplateXml());
            analysis.LoadFromTemplate(template, UsUnits);
            Assert.Equal(eAnalysisType.Screener, template.AnalysisType.GetValue());
            Assert.False(analysis.Validate());
        }

        [Fact]
        public void CurlAndWarpClearsItsResultsWhenPoissonsRatioChanges()
        {
            var analysis = new Common.Analyses.CW.Analysis(UsUnits, null);
            int cleared = 0;
            analysis.StateChanged += (sender, e) => cleared++;
            analysis.PccPoissonsRatio.SetValue(0.2f);
            Assert.Equal(1, cleared);
        }

        [Fact]
        public void GrindingStrategiesReadAgainReplaceTheOnesReadBefore()
        {
            var saved = new Common.Analyses.Grinding.GrindingStrategyCollection { new Common.Analyses.Grinding.GrindingStrategy() };
            var document = new XmlDocument();
            using (XmlWriter writer = document.CreateNavigator().AppendChild())
            {
                writer.WriteStartElement("Analysis");
                writer.WriteStartElement("GrindingStrategies");
                saved.Write(writer);
                writer.WriteEndElement();
                writer.WriteEndElement();
            }
            var strategies = new Common.Analyses.Grinding.GrindingStrategyCollection();
            strategies.Read(document.DocumentElement);
            strategies.Read(document.DocumentElement);
            Assert.Equal(saved[0].Key, strategies.Single().Key);
        }

        [Fact]
        public void HistogramCutsTheBinBeforeTheLastAtTheUpperBound()
        {
            var inputs = new HistogramInputs();
            inputs.LowerBound.SetValue(1f);
            inputs.UpperBound.SetValue(2f);
            inputs.Interval.SetValue(2f);
            var results = new HistogramResults(RideQualityIndex.IRI);
            results.CreateHistogramLots(inputs);
            Assert.Equal(new[] { 0f, 1f, 2f }, results.LowerBounds.GetValues());
            Assert.Equal(new[] { 1f, 2f, 4f }, results.UpperBounds.GetValues());
        }

        private static SelectedProfile Select(DataFile file, eChannelType type, string sectionKey)
        {
            var selection = new SelectedProfile(file.Key.GetValue(), file.Profiles.ItemByType(type).Key);
            selection.SectionKey.SetValue(sectionKey);
            return selection;
        }

        [Fact]
        public void ProfilographAndStraightedgeRefuseTwoSectionsOfOneFileBeforeAFileThatPasses()
        {
            var files = new DataFileCollection();
            var mixed = EngineTests.MakeFile(files, 0.05f, i => 0, i => 0, 400);
            var other = EngineTests.MakeFile(files, 0.05f, i => 0, i => 0, 400);
            var part = mixed.Sections.Add("Part");
            part.StopIndex = 399;
            var profilograph = new Common.Analyses.PG.Analysis(true, files);
            profilograph.SegmentLength.SetValue(1f, eUnit.Meters);
            var straightedge = new Common.Analyses.RSE.Analysis(true, files);
            straightedge.StraightedgeLength.SetValue(1f, eUnit.Meters);
            foreach (var selections in new[] { profilograph.SelectedProfiles, straightedge.SelectedProfiles })
            {
                selections.Add(Select(mixed, eChannelType.Left, mixed.DefaultSectionKey.GetValue()));
                selections.Add(Select(mixed, eChannelType.Right, part.Key));
                selections.Add(Select(other, eChannelType.Left, other.DefaultSectionKey.GetValue()));
            }
            profilograph.SelectedProfiles[0].IsReference.SetValue(true);
            Assert.False(profilograph.Validate());
            Assert.False(straightedge.Validate());
        }

        [Fact]
        public void ProfilographSplitsLotsAtMilepostsCountingDown()
        {
            var files = new DataFileCollection();
            var file = EngineTests.MakeFile(files, 0.05f, i => Math.Sin(i / 100.0), i => 0, 2901);
            file.ProfilerDirection = eDirectionOfTravel.Reverse;
            file.StartMilepost.SetValue(10f);
            file.CreateMilepostArray();
            var analysis = new Common.Analyses.PG.Analysis(true, files);
            analysis.SegmentLength.SetValue(50f, eUnit.Meters);
            analysis.AddSelection(eChannelType.Left, files);
            analysis.SelectedProfiles[0].IsReference.SetValue(true);
            Assert.True(new Common.Analyses.PG.Analyzer().Analyze(analysis, files.AsReadOnlyDictionary(), true));
            Assert.Equal(new[] { 1000, 2000 }, analysis.CroppedSegmentIndexes);
            Assert.Equal(3, analysis.Results.Values.Single().LotStats.Count);
        }

        [Fact]
        public void ScreenerAnalysesAFileOnceWhenTwoOfItsProfilesAreSelected()
        {
            var files = new DataFileCollection();
            var file = EngineTests.MakeFile(files, 0.05f, i => 0, i => 0, 400);
            var analysis = new Common.Analyses.Screener.Analysis(UsUnits, files);
            analysis.SelectedProfiles.Add(Select(file, eChannelType.Left, file.DefaultSectionKey.GetValue()));
            analysis.SelectedProfiles.Add(Select(file, eChannelType.Right, file.DefaultSectionKey.GetValue()));
            new Common.Analyses.Screener.Analyzer().Analyze(analysis, files);
            Assert.Single(analysis.FileResults);
            Assert.Equal(2, analysis.ProfileResults.Count);
        }
    }
}
