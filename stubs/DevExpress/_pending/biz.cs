// Pending stand-ins declared by the biz helper in namespaces it does not own (dropped when the
// owner provides them). Written from the project's callers.
using System;
using System.Collections;
using System.Collections.Generic;



