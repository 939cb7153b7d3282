// Namespaces that the files only import (using); they hold no type of their own.
namespace DRADEVIO.OpenAPISDK.IO { }
namespace DRADEVIO.OpenAPISDK.Security { }
namespace DRADEVIO.OpenAPISDK.Common.Http { }
namespace DRADEVIO.OpenAPISDK.BaseLayer.RequestSchema { }
namespace DRADEVIO.OpenAPISDK.BaseLayer.ResponseSchema { }
