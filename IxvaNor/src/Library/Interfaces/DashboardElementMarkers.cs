namespace IxvaNor.Library.Interfaces;

/// <summary>
/// Mark each kind of dashboard element, so converters can tell them apart without the WPF types.
/// </summary>
public interface IAnnotationElement : IDashboardElement { }
public interface IPieChartElement : IDashboardElement { }
public interface IPortionsGaugeElement : IDashboardElement { }
public interface ISimpleDiagramElement : IDashboardElement { }
public interface ISingleValueDisplayElement : IDashboardElement { }
public interface IToggleSwitchElement : IDashboardElement { }
public interface IValueChangesListElement : IDashboardElement { }
public interface IValueGaugeElement : IDashboardElement { }
