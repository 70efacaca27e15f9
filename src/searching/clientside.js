// The client-side functions that the search page calls.
