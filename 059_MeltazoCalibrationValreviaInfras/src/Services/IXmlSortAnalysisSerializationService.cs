/*
 * Loads and saves a SortAnalysisModel, with the isUsingLocalFile flag passed to both calls, the
 * same Load/Save shape IXmlSerializationService uses for SettingsModel.
 */
namespace Meltazo.Calibration.Valrevia.Infrastructure.Services
{
    using System.Windows;
    using System.Windows.Controls;
    using System.Xml.Serialization;
    using System.Web;

    using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
    using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;

    public interface IXmlSortAnalysisSerializationService
    {
        SortAnalysisModel Load(bool isUsingLocalFile);

        void Save(bool isUsingLocalFile, SortAnalysisModel sortAnalysisModel);
    }
}
