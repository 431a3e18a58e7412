using System;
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
    }
}
