namespace RnD.Common.Enums
{
    /// <summary>
    /// The chart statistics a result validation layout can show as columns; the member name is the
    /// column type description the layout stores.
    /// </summary>
    public enum ChartStatisticsColumns
    {
        /// <summary>
        /// The chart's SQC average.
        /// </summary>
        SqcAverage,
        /// <summary>
        /// The chart's SQC minimum.
        /// </summary>
        SqcMin,
        /// <summary>
        /// The chart's SQC maximum.
        /// </summary>
        SqcMax,
        /// <summary>
        /// The chart's SQC standard deviation.
        /// </summary>
        SqcStandardDeviation
    }
}
