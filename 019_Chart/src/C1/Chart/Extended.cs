namespace C1.Chart.Extended
{
	// The namespace of the extended chart types. The renderers import it; none of its types is
	// part of this build.
}
