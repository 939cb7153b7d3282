/*
 * Creates one OpenSSLWrapper the first time Instance is read, then returns that same object on
 * every later read.
 */
namespace DRADEVIO.OpenAPISDK.BaseLayer.DevRequest
{
    internal class OpenSSLWrapperSingleton
    {
        private static OpenSSLWrapper instance;

        /// <summary>
        /// The private constructor keeps this holder class from being instantiated.
        /// </summary>
        private OpenSSLWrapperSingleton() { }

        public static OpenSSLWrapper Instance 
        { 
            get
            {
                if (instance == null)
                {
                    instance = new OpenSSLWrapper();
                }
                return instance; 
            }
        }
    }
}
